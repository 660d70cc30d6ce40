Imports System.Xml

Partial Public Class CreditMemos

    ''' <summary>
    ''' Builds one CreditMemo from a CreditMemoRet node, including linked transactions, top-level
    ''' lines and line groups with their nested lines, and appends it to _creditMemoList. Any
    ''' optional element that is absent leaves the matching property at its default. Every lookup
    ''' uses "./", so only direct children of the node are matched.
    ''' </summary>
    Private Sub WalkCreditMemoRet(ByVal CreditMemoRet As XmlNode, _
                             ByVal _creditMemoList As List(Of CreditMemo))
        ' Every step from the cancel check to the final Add runs inside this Try. An exception
        ' from any lookup, conversion, helper call or list Add therefore reaches the single Catch
        ' at the bottom, which logs it and returns normally instead of passing it to the caller.
        Try
            ' A cancel request ends the walk before anything is built. The memo is neither added
            ' nor recorded as an error.
            If gCancel = True Then
                ' gCancel is checked once, on entry, and nothing further down reads it again. A
                ' cancel raised while this memo is being parsed lets the memo finish and be added;
                ' only the next call to this method sees the flag.
                Exit Sub
            End If

            ' A missing node returns without adding a memo or recording a sync error.
            If CreditMemoRet Is Nothing Then
                ' Without this return, the first SelectSingleNode call below would raise a
                ' NullReferenceException on the Nothing node. The Catch would then log it and
                ' record a sync error, so returning here keeps an absent node out of the error
                ' records.
                Exit Sub
            End If

            ' Everything is read into d first; the caller sees d only through the final Add.
            Dim d As New CreditMemo
            ' Inside this With, a leading dot means d until one of the nested With blocks for
            ' linkedTxnR, tmpCLR or tmpCLGR takes over. In those nested parts the code names d
            ' explicitly where the memo is meant, as in the PARENT_IDKEY assignments.
            With d


                ' TxnID is read before any child loop because every linked transaction, line and
                ' group below copies it as PARENT_IDKEY. If this element is absent, all of them
                ' carry the default TxnID value.
                If CreditMemoRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    ' SelectSingleNode returns the first match in document order, so if two TxnID
                    ' children were present only the first would be kept. Every single-value
                    ' lookup in this method follows the same first-match rule.
                    .TxnID = CreditMemoRet.SelectSingleNode("./TxnID").InnerText
                End If


                ' TimeCreated, TimeModified, TxnDate, DueDate and ShipDate all go through DateTimeFromQBToDB;
                ' the raw XML text is not kept.
                If CreditMemoRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' Each field is looked up twice, once for the Nothing test and once for the
                    ' read. Both calls run the same XPath against a document that nothing here
                    ' changes, so they return the same node. Whatever DateTimeFromQBToDB returns
                    ' is stored, and anything it throws drops the memo through the Catch.
                    .TimeCreated = DateTimeFromQBToDB(CreditMemoRet.SelectSingleNode("./TimeCreated").InnerText())
                End If

                If CreditMemoRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    ' TimeCreated and TimeModified are tested separately, so a memo that carries
                    ' only one of them keeps the other property at its default.
                    .TimeModified = DateTimeFromQBToDB(CreditMemoRet.SelectSingleNode("./TimeModified").InnerText())
                End If

                If CreditMemoRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    ' EditSequence receives the element text with no conversion call in between,
                    ' so unlike the header dates it is stored exactly as the XML spells it.
                    .EditSequence = CreditMemoRet.SelectSingleNode("./EditSequence").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then
                    ' TxnNumber, like TxnID, EditSequence and RefNumber, is taken straight from
                    ' InnerText. None of these identifiers is trimmed or validated before it is
                    ' stored.
                    .TxnNumber = CreditMemoRet.SelectSingleNode("./TxnNumber").InnerText
                End If


                ' This pattern is used for every Ref block. ListID and FullName are looked up only
                ' when the Ref element exists, and either child can be absent on its own, leaving
                ' that one property at its default.
                If CreditMemoRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    ' The path ./CustomerRef/ListID collects the ListID children of every direct
                    ' CustomerRef child in document order, and SelectSingleNode keeps the first.
                    ' With two CustomerRef elements where only the second has a ListID, that
                    ' second ListID is the one stored.
                    If CreditMemoRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then
                        .CustomerRef_ListID = CreditMemoRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then
                        .CustomerRef_FullName = CreditMemoRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If


                ' The header ClassRef fills only d's ClassRef_ properties. Lines read their own
                ' ClassRef further down, and a line without one is not given the header's value.
                If CreditMemoRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                        .ClassRef_ListID = CreditMemoRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                        .ClassRef_FullName = CreditMemoRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If
                End If


                ' An ARAccountRef element that has neither ListID nor FullName inside passes the
                ' outer test but sets nothing. Both ARAccountRef_ properties then stay exactly as
                ' if the element were absent.
                If CreditMemoRet.SelectSingleNode("./ARAccountRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./ARAccountRef/ListID") IsNot Nothing Then
                        .ARAccountRef_ListID = CreditMemoRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ARAccountRef/FullName") IsNot Nothing Then
                        .ARAccountRef_FullName = CreditMemoRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                    End If
                End If


                ' TemplateRef is read only at the header level; the line and group loops have no
                ' TemplateRef lookup.
                If CreditMemoRet.SelectSingleNode("./TemplateRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./TemplateRef/ListID") IsNot Nothing Then
                        .TemplateRef_ListID = CreditMemoRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./TemplateRef/FullName") IsNot Nothing Then
                        .TemplateRef_FullName = CreditMemoRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./TxnDate") IsNot Nothing Then
                    ' The order of these header reads does not matter, because each one depends
                    ' only on its own element. TxnID is the exception: it must stay ahead of the
                    ' child loops.
                    .TxnDate = DateTimeFromQBToDB(CreditMemoRet.SelectSingleNode("./TxnDate").InnerText())
                End If


                If CreditMemoRet.SelectSingleNode("./RefNumber") IsNot Nothing Then
                    ' RefNumber is stored as text and plays no part in linking. The child records
                    ' below are tied to the memo only through d.TxnID.
                    .RefNumber = CreditMemoRet.SelectSingleNode("./RefNumber").InnerText
                End If


                ' When BillAddress is absent, all ten BillAddress_ properties keep their defaults.
                ' Each child inside is optional as well.
                If CreditMemoRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    ' Each AddrN property is filled from the element with the same number, so
                    ' positions never shift. For example, if Addr1 and Addr3 are present and Addr2
                    ' is absent, BillAddress_Addr2 stays at its default and Addr3 still goes to
                    ' BillAddress_Addr3.
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then
                        .BillAddress_Addr1 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then
                        .BillAddress_Addr2 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then
                        .BillAddress_Addr3 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then
                        .BillAddress_Addr4 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then
                        .BillAddress_Addr5 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then
                        .BillAddress_City = CreditMemoRet.SelectSingleNode("./BillAddress/City").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then
                        .BillAddress_State = CreditMemoRet.SelectSingleNode("./BillAddress/State").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then
                        ' PostalCode is copied as text without any format check, so a code
                        ' containing a space or a dash reaches BillAddress_PostalCode exactly as
                        ' sent.
                        .BillAddress_PostalCode = CreditMemoRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then
                        .BillAddress_Country = CreditMemoRet.SelectSingleNode("./BillAddress/Country").InnerText
                    End If
                    ' Note is the last BillAddress child read. The order of these ten reads does
                    ' not matter, because each one touches only its own property.
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then
                        .BillAddress_Note = CreditMemoRet.SelectSingleNode("./BillAddress/Note").InnerText
                    End If
                End If


                ' ShipAddress is handled the same way as BillAddress, with each of its ten
                ' children optional.
                If CreditMemoRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    ' Every path here names ShipAddress, so a response with only BillAddress
                    ' leaves all ShipAddress_ properties at their defaults. Nothing is copied
                    ' across from the billing address.
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then
                        .ShipAddress_Addr1 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then
                        .ShipAddress_Addr2 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then
                        .ShipAddress_Addr3 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then
                        .ShipAddress_Addr4 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then
                        .ShipAddress_Addr5 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then
                        .ShipAddress_City = CreditMemoRet.SelectSingleNode("./ShipAddress/City").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then
                        .ShipAddress_State = CreditMemoRet.SelectSingleNode("./ShipAddress/State").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then
                        .ShipAddress_PostalCode = CreditMemoRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then
                        .ShipAddress_Country = CreditMemoRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then
                        .ShipAddress_Note = CreditMemoRet.SelectSingleNode("./ShipAddress/Note").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./IsPending") IsNot Nothing Then
                    ' IsPending is assigned from InnerText. If the property is Boolean, Visual
                    ' Basic's string conversion accepts True or False in any letter case, as well
                    ' as numeric text. Any other text throws, and the Catch drops the memo.
                    .IsPending = CreditMemoRet.SelectSingleNode("./IsPending").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./PONumber") IsNot Nothing Then
                    ' PONumber is free text and is stored without trimming or a length check.
                    .PONumber = CreditMemoRet.SelectSingleNode("./PONumber").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then
                        .TermsRef_ListID = CreditMemoRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then
                        .TermsRef_FullName = CreditMemoRet.SelectSingleNode("./TermsRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./DueDate") IsNot Nothing Then
                    ' DueDate is converted the same way as TxnDate, but the two are never
                    ' compared. A DueDate earlier than TxnDate is stored as given.
                    .DueDate = DateTimeFromQBToDB(CreditMemoRet.SelectSingleNode("./DueDate").InnerText())
                End If


                If CreditMemoRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    ' SalesRepRef is read only from the memo header; the line and group loops have
                    ' no sales rep lookup.
                    If CreditMemoRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then
                        .SalesRepRef_ListID = CreditMemoRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then
                        .SalesRepRef_FullName = CreditMemoRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./FOB") IsNot Nothing Then
                    ' FOB is copied as plain text with no conversion.
                    .FOB = CreditMemoRet.SelectSingleNode("./FOB").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./ShipDate") IsNot Nothing Then
                    ' ShipDate, ShipAddress and ShipMethodRef are tested independently, so any one
                    ' of the three can be present without the others.
                    .ShipDate = DateTimeFromQBToDB(CreditMemoRet.SelectSingleNode("./ShipDate").InnerText())
                End If


                If CreditMemoRet.SelectSingleNode("./ShipMethodRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./ShipMethodRef/ListID") IsNot Nothing Then
                        .ShipMethodRef_ListID = CreditMemoRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ShipMethodRef/FullName") IsNot Nothing Then
                        .ShipMethodRef_FullName = CreditMemoRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                    End If
                End If


                ' Amounts, rates and percentages are assigned straight from the element text. If
                ' the target property is numeric and the text does not convert, the exception
                ' lands in the catch and the whole memo is dropped.
                If CreditMemoRet.SelectSingleNode("./Subtotal") IsNot Nothing Then
                    .Subtotal = CreditMemoRet.SelectSingleNode("./Subtotal").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    ' The header ItemSalesTaxRef is stored on d, while each line's SalesTaxCodeRef
                    ' is stored on that line. Nothing in this method reconciles the two.
                    If CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then
                        .ItemSalesTaxRef_ListID = CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then
                        .ItemSalesTaxRef_FullName = CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./SalesTaxPercentage") IsNot Nothing Then
                    ' SalesTaxPercentage, Subtotal and SalesTaxTotal are stored as sent, and no
                    ' tax is computed here. A percentage of 8 with a Subtotal of 100 does not
                    ' force SalesTaxTotal to 8; whatever SalesTaxTotal the XML holds is kept.
                    .SalesTaxPercentage = CreditMemoRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./SalesTaxTotal") IsNot Nothing Then
                    .SalesTaxTotal = CreditMemoRet.SelectSingleNode("./SalesTaxTotal").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then
                    ' TotalAmount is taken from the memo element and is not summed from the lines
                    ' and groups read below.
                    .TotalAmount = CreditMemoRet.SelectSingleNode("./TotalAmount").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./CreditRemaining") IsNot Nothing Then
                    ' CreditRemaining is stored alongside TotalAmount with no check that it stays
                    ' within it.
                    .CreditRemaining = CreditMemoRet.SelectSingleNode("./CreditRemaining").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    ' CurrencyRef is stored as a reference only. None of the amounts read in this
                    ' method is converted by it.
                    If CreditMemoRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then
                        .CurrencyRef_ListID = CreditMemoRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then
                        .CurrencyRef_FullName = CreditMemoRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then
                    ' ExchangeRate is kept as sent and is not applied to any amount in this
                    ' method.
                    .ExchangeRate = CreditMemoRet.SelectSingleNode("./ExchangeRate").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./CreditRemainingInHomeCurrency") IsNot Nothing Then
                    ' The home-currency figure comes from its own element and is not derived here.
                    ' For example, CreditRemaining 50 with ExchangeRate 1.2 does not produce 60
                    ' unless the XML itself sends 60.
                    .CreditRemainingInHomeCurrency = CreditMemoRet.SelectSingleNode("./CreditRemainingInHomeCurrency").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./Memo") IsNot Nothing Then
                    ' InnerText joins the text of the element and all of its descendants, so Memo
                    ' receives the full text content of the element.
                    .Memo = CreditMemoRet.SelectSingleNode("./Memo").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./CustomerMsgRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./CustomerMsgRef/ListID") IsNot Nothing Then
                        .CustomerMsgRef_ListID = CreditMemoRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./CustomerMsgRef/FullName") IsNot Nothing Then
                        .CustomerMsgRef_FullName = CreditMemoRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then
                    ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded are separate flags, each read
                    ' only when its own element is present. An absent flag is not treated as false
                    ' here; the property simply keeps its default.
                    .IsToBePrinted = CreditMemoRet.SelectSingleNode("./IsToBePrinted").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./IsToBeEmailed") IsNot Nothing Then
                    .IsToBeEmailed = CreditMemoRet.SelectSingleNode("./IsToBeEmailed").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then
                    .IsTaxIncluded = CreditMemoRet.SelectSingleNode("./IsTaxIncluded").InnerText
                End If


                ' The element is CustomerSalesTaxCodeRef, but the properties use the
                ' CustSalesTaxCodeRef_ prefix. Search by the property name when tracing this
                ' field.
                If CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") IsNot Nothing Then
                        ' Only the property prefix is shortened; the XPath still names the element
                        ' in full. Renaming the properties therefore needs no change to these
                        ' paths.
                        .CustSalesTaxCodeRef_ListID = CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    End If
                    If CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") IsNot Nothing Then
                        .CustSalesTaxCodeRef_FullName = CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                    End If
                End If


                If CreditMemoRet.SelectSingleNode("./Other") IsNot Nothing Then
                    ' Other is a single header field. Lines use the separate Other1 and Other2
                    ' elements, read in the line loops.
                    .Other = CreditMemoRet.SelectSingleNode("./Other").InnerText
                End If


                If CreditMemoRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    ' No Guid parsing call is made here; the element text goes straight to
                    ' ExternalGUID.
                    .ExternalGUID = CreditMemoRet.SelectSingleNode("./ExternalGUID").InnerText
                End If


                ' Unlike SelectSingleNode, SelectNodes returns every matching direct child in
                ' document order. All of the memo's DataExtRet entries therefore reach the helper
                ' together in one call.
                Dim dataExtRetList As XmlNodeList = CreditMemoRet.SelectNodes("./DataExtRet")
                ' If SelectNodes hands back a list with no entries, the helper is still called
                ' with it. What happens to the CustomField slots in that case is decided inside
                ' the helper.
                If dataExtRetList IsNot Nothing Then

                    ' Header custom fields are looked up under TableNameQB, while line and group
                    ' custom fields below use "Item". The helper receives the whole DataExtRet
                    ' list and all fifteen CustomField slots; which slot an entry lands in is
                    ' decided there.
                    SetCustomFieldByTableNameQB(TableNameQB, dataExtRetList, _
                        .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                        .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                        .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                End If

                'begin walk linked txn
                Dim linkedTxnNL As XmlNodeList = CreditMemoRet.SelectNodes("./LinkedTxn")
                ' With no LinkedTxn elements, Count is 0 and the loop below runs zero times, so
                ' linkedTxnList gains nothing.
                If linkedTxnNL IsNot Nothing Then
                    Dim i As Integer = 0
                    Dim linkedTxnR As New LinkedTxn
                    ' For i = 0 To Count - 1 runs zero times when Count is 0.
                    For i = 0 To linkedTxnNL.Count - 1
                        ' A fresh LinkedTxn is needed on every pass. Reusing the instance created
                        ' above the loop would add the same object each time, and every entry
                        ' would end up holding the last element's values.
                        linkedTxnR = New LinkedTxn
                        ' Item(i) walks the list in document order, which is what makes each
                        ' SeqNum match the position of its LinkedTxn element among the memo's
                        ' LinkedTxn children.
                        Dim linkedTxnNode As XmlNode = linkedTxnNL.Item(i)
                        ' Inside this With a leading dot means linkedTxnR, so .TxnID below is the
                        ' link's own field, not the memo's.
                        With linkedTxnR

                            If linkedTxnNode.SelectSingleNode("./TxnID") IsNot Nothing Then
                                ' This TxnID is the linked transaction's own ID, read from inside
                                ' the LinkedTxn element. The memo's TxnID reaches the link
                                ' separately, as PARENT_IDKEY after the With block.
                                .TxnID = linkedTxnNode.SelectSingleNode("./TxnID").InnerText
                            End If

                            If linkedTxnNode.SelectSingleNode("./TxnType") IsNot Nothing Then
                                ' TxnType, RefNumber and LinkType are copied as text, with no
                                ' check against any fixed set of values.
                                .TxnType = linkedTxnNode.SelectSingleNode("./TxnType").InnerText
                            End If

                            If linkedTxnNode.SelectSingleNode("./TxnDate") IsNot Nothing Then
                                ' Unlike the header TxnDate, this date is stored as the raw
                                ' element text without DateTimeFromQBToDB.
                                .TxnDate = linkedTxnNode.SelectSingleNode("./TxnDate").InnerText
                            End If

                            If linkedTxnNode.SelectSingleNode("./RefNumber") IsNot Nothing Then
                                .RefNumber = linkedTxnNode.SelectSingleNode("./RefNumber").InnerText
                            End If

                            If linkedTxnNode.SelectSingleNode("./LinkType") IsNot Nothing Then
                                .LinkType = linkedTxnNode.SelectSingleNode("./LinkType").InnerText
                            End If

                            If linkedTxnNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                ' A link Amount that fails to convert to the property's type
                                ' throws here and discards the whole memo, not only this link.
                                .Amount = linkedTxnNode.SelectSingleNode("./Amount").InnerText
                            End If

                        End With
                        ' This runs after the With block but still inside With d, so d.TxnID is
                        ' the value read at the top. Every link of the memo shares it; three links
                        ' all carry the same PARENT_IDKEY and differ only in SeqNum.
                        linkedTxnR.PARENT_IDKEY = d.TxnID
                        ' SeqNum is 1-based in document order. For example, the third LinkedTxn
                        ' element gets SeqNum 3.
                        linkedTxnR.SeqNum = i + 1
                        ' The method only adds to linkedTxnList and never assigns it. The list
                        ' therefore has to exist on a newly created CreditMemo before this line
                        ' runs.
                        d.linkedTxnList.Add(linkedTxnR)

                    Next
                End If
                'end walk linkedtxn

                'begin parseCLR
                Dim CLRNL As XmlNodeList = CreditMemoRet.SelectNodes("./CreditMemoLineRet")

                ' "./CreditMemoLineRet" matches only direct children of the memo. Lines nested
                ' inside a CreditMemoLineGroupRet are not picked up here; the group loop below
                ' collects them, so each line is read once.
                If CLRNL IsNot Nothing Then
                    Dim j As Integer = 0
                    Dim tmpCLR As New CreditMemoLineRet
                    ' A memo with no top-level lines leaves creditMemoLineRetList unchanged.
                    For j = 0 To CLRNL.Count - 1
                        ' A new line object per pass, for the same reason: each list entry must be
                        ' its own instance.
                        tmpCLR = New CreditMemoLineRet
                        ' Every path below starts from CLRNode, so fields belonging to
                        ' neighbouring lines or to the memo header cannot leak into this line.
                        Dim CLRNode As XmlNode = CLRNL.Item(j)
                        With tmpCLR


                            ' A top-level line's TxnLineID identifies the line itself. Unlike a
                            ' group's TxnLineID, nothing else in this method copies it into
                            ' another object.
                            If CLRNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                .TxnLineID = CLRNode.SelectSingleNode("./TxnLineID").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                ' ItemRef is read per line. Groups read ItemGroupRef instead, and
                                ' lines inside a group get their own ItemRef read in the nested
                                ' loop.
                                If CLRNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then
                                    .ItemRef_ListID = CLRNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                End If
                                If CLRNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then
                                    .ItemRef_FullName = CLRNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                            End If


                            If CLRNode.SelectSingleNode("./Desc") IsNot Nothing Then
                                ' A line's Desc is separate from the memo's Memo and from a
                                ' group's Desc; each level keeps its own text.
                                .Desc = CLRNode.SelectSingleNode("./Desc").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./Quantity") IsNot Nothing Then
                                ' Quantity, Rate and Amount are stored separately and not
                                ' cross-checked. A line with Quantity 2 and Rate 5 keeps whatever
                                ' Amount its XML sends; 10 is not computed here.
                                .Quantity = CLRNode.SelectSingleNode("./Quantity").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then
                                .UnitOfMeasure = CLRNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                ' OverrideUOMSetRef and UnitOfMeasure are tested independently, so
                                ' either one can be filled without the other.
                                If CLRNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then
                                    .OverrideUOMSetRef_ListID = CLRNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                End If
                                If CLRNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then
                                    .OverrideUOMSetRef_FullName = CLRNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                            End If


                            If CLRNode.SelectSingleNode("./Rate") IsNot Nothing Then
                                ' When both Rate and RatePercent are present, both are read;
                                ' neither one clears the other.
                                .Rate = CLRNode.SelectSingleNode("./Rate").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./RatePercent") IsNot Nothing Then
                                .RatePercent = CLRNode.SelectSingleNode("./RatePercent").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If CLRNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                                    .ClassRef_ListID = CLRNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If
                                If CLRNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                                    .ClassRef_FullName = CLRNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If


                            If CLRNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                .Amount = CLRNode.SelectSingleNode("./Amount").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./TaxAmount") IsNot Nothing Then
                                ' TaxAmount is stored per line and is not added into the memo's
                                ' SalesTaxTotal here.
                                .TaxAmount = CLRNode.SelectSingleNode("./TaxAmount").InnerText
                            End If


                            ' InventorySiteRef maps to InvSiteRef_ properties, and
                            ' InventorySiteLocationRef below maps to InvSiteLocRef_.
                            If CLRNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If CLRNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then
                                    .InvSiteRef_ListID = CLRNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                End If
                                If CLRNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then
                                    .InvSiteRef_FullName = CLRNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                End If
                            End If


                            If CLRNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                ' The location block is tested on its own, so a location can be
                                ' filled even when InventorySiteRef is absent.
                                If CLRNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then
                                    .InvSiteLocRef_ListID = CLRNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                End If
                                If CLRNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then
                                    .InvSiteLocRef_FullName = CLRNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                            End If


                            If CLRNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then
                                ' SerialNumber and LotNumber are each read if present; the code
                                ' does not require exactly one of them.
                                .SerialNumber = CLRNode.SelectSingleNode("./SerialNumber").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./LotNumber") IsNot Nothing Then
                                .LotNumber = CLRNode.SelectSingleNode("./LotNumber").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./ServiceDate") IsNot Nothing Then
                                ' ServiceDate is stored as raw text, not passed through DateTimeFromQBToDB
                                ' like the header dates.
                                .ServiceDate = CLRNode.SelectSingleNode("./ServiceDate").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                ' Each line keeps its own SalesTaxCodeRef. The memo-level
                                ' CustomerSalesTaxCodeRef read earlier is not copied down when a
                                ' line lacks one.
                                If CLRNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                                    .SalesTaxCodeRef_ListID = CLRNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If
                                If CLRNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                                    .SalesTaxCodeRef_FullName = CLRNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If


                            If CLRNode.SelectSingleNode("./IsTaxable") IsNot Nothing Then
                                .IsTaxable = CLRNode.SelectSingleNode("./IsTaxable").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./Other1") IsNot Nothing Then
                                ' Other1 and Other2 are two separate free-text fields, each filled
                                ' from its own element.
                                .Other1 = CLRNode.SelectSingleNode("./Other1").InnerText
                            End If


                            If CLRNode.SelectSingleNode("./Other2") IsNot Nothing Then
                                .Other2 = CLRNode.SelectSingleNode("./Other2").InnerText
                            End If


                            ' The input section and the result section are checked separately. A
                            ' line may carry only card input, only a result, or both, and any
                            ' child inside either section may be missing.
                            If CLRNode.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                                    ' Each input value is copied as text, exactly as the XML sends
                                    ' it, with no reformatting.
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then
                                        .CCTII_CreditCardNumber = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then
                                        ' ExpirationMonth and ExpirationYear go into two separate
                                        ' properties and are not combined into a date.
                                        .CCTII_ExpirationMonth = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then
                                        .CCTII_ExpirationYear = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then
                                        .CCTII_NameOnCard = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then
                                        .CCTII_CreditCardAddress = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then
                                        .CCTII_CreditCardPostalCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then
                                        .CCTII_CommercialCardCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then
                                        .CCTII_TransactionMode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then
                                        ' CreditCardTxnType is the last of the nine input fields.
                                        ' Each is tested on its own, so any subset of them may be
                                        ' filled.
                                        .CCTII_CreditCardTxnType = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                    End If
                                End If
                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then
                                        ' ResultCode is stored as sent, and nothing in this method
                                        ' acts on its value. A line whose card result reports a
                                        ' failure is still read and added like any other.
                                        .CCTRI_ResultCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then
                                        .CCTRI_ResultMessage = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then
                                        .CCTRI_CreditCardTransID = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then
                                        .CCTRI_MerchantAccountNumber = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then
                                        .CCTRI_AuthorizationCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then
                                        .CCTRI_AVSStreet = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then
                                        .CCTRI_AVSZip = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then
                                        .CCTRI_CardSecurityCodeMatch = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then
                                        .CCTRI_ReconBatchID = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then
                                        .CCTRI_PaymentGroupingCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then
                                        .CCTRI_PaymentStatus = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then
                                        ' TxnAuthorizationTime is stored as raw text; it does not
                                        ' go through DateTimeFromQBToDB like the header dates.
                                        .CCTRI_TxnAuthorizationTime = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then
                                        ' TxnAuthorizationStamp is kept apart from
                                        ' TxnAuthorizationTime, and each is read from its own
                                        ' element.
                                        .CCTRI_TxnAuthorizationStamp = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                    End If
                                    If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then
                                        ' ClientTransID is the last of the fourteen result fields,
                                        ' and each of them is copied only when its own element is
                                        ' present.
                                        .CCTRI_ClientTransID = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                                    End If
                                End If
                            End If

                            ' Each line's DataExtRet children are read separately from the memo's,
                            ' so line and header custom fields do not mix.
                            Dim dataExtRetList2 As XmlNodeList = CLRNode.SelectNodes("./DataExtRet")
                            If dataExtRetList2 IsNot Nothing Then

                                ' Line custom fields use "Item" as the table name, not
                                ' TableNameQB.
                                SetCustomFieldByTableNameQB("Item", dataExtRetList2, _
                                    .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                    .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                    .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                            End If

                        End With
                        ' Top-level lines get PARENT_IDKEY only. GroupPARENT_IDKEY is set only for
                        ' lines read inside a group.
                        tmpCLR.PARENT_IDKEY = d.TxnID
                        ' Top-level line numbering counts only direct CreditMemoLineRet children.
                        ' With two top-level lines and a group between them, the lines get 1 and
                        ' 2.
                        tmpCLR.SeqNum = j + 1
                        ' Only top-level lines land in d.creditMemoLineRetList, because grouped
                        ' lines are stored in each group's own list. This list's Count therefore
                        ' equals the number of direct CreditMemoLineRet children of the memo.
                        d.creditMemoLineRetList.Add(tmpCLR)

                    Next

                End If
                'end parseCLR

                'begin parseCLGR
                Dim CLGRNL As XmlNodeList = CreditMemoRet.SelectNodes("./CreditMemoLineGroupRet")


                ' Groups are read after all top-level lines, into a separate list. The original
                ' interleaving of lines and groups in the XML is not kept; each kind keeps only
                ' its own SeqNum order.
                If CLGRNL IsNot Nothing Then
                    Dim k As Integer = 0
                    Dim tmpCLGR As New CreditMemoLineGroupRet
                    ' A memo with no groups leaves creditMemoLineGroupRetList unchanged.
                    For k = 0 To CLGRNL.Count - 1
                        ' A new group object per pass keeps each group's fields and its own line
                        ' list separate.
                        tmpCLGR = New CreditMemoLineGroupRet
                        ' Every lookup in this pass starts at CLGRNode, so "./Desc" or
                        ' "./Quantity" below match the group's own elements, never those of the
                        ' lines nested inside it.
                        Dim CLGRNode As XmlNode = CLGRNL.Item(k)
                        With tmpCLGR

                            ' The group's TxnLineID must be read before its nested lines, because
                            ' each of them copies it as GroupPARENT_IDKEY.
                            If CLGRNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                ' If two groups share a TxnLineID, or both lack one, their lines
                                ' receive the same GroupPARENT_IDKEY. Those lines can then be told
                                ' apart only by the group object that holds them.
                                .TxnLineID = CLGRNode.SelectSingleNode("./TxnLineID").InnerText
                            End If


                            If CLGRNode.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                ' ItemGroupRef is the group's own reference; each nested line
                                ' reads its own ItemRef in the loop below.
                                If CLGRNode.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then
                                    .ItemGroupRef_ListID = CLGRNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                End If
                                If CLGRNode.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then
                                    .ItemGroupRef_FullName = CLGRNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                            End If


                            If CLGRNode.SelectSingleNode("./Desc") IsNot Nothing Then
                                .Desc = CLGRNode.SelectSingleNode("./Desc").InnerText
                            End If


                            If CLGRNode.SelectSingleNode("./Quantity") IsNot Nothing Then
                                ' The group's Quantity is stored as sent and is not applied to the
                                ' quantities of its nested lines.
                                .Quantity = CLGRNode.SelectSingleNode("./Quantity").InnerText
                            End If


                            If CLGRNode.SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then
                                ' IsPrintItemsInGroup is stored on the group only. It does not
                                ' change which nested lines are read; every nested line is
                                ' collected whatever its value.
                                .IsPrintItemsInGroup = CLGRNode.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            End If


                            If CLGRNode.SelectSingleNode("./TotalAmount") IsNot Nothing Then
                                ' The group's TotalAmount comes from its own element, not from its
                                ' nested lines. Lines of 30 and 20 do not make it 50 unless the
                                ' XML says 50.
                                .TotalAmount = CLGRNode.SelectSingleNode("./TotalAmount").InnerText
                            End If


                            If CLGRNode.SelectSingleNode("./ServiceDate") IsNot Nothing Then
                                ' The group ServiceDate is also kept as raw text.
                                .ServiceDate = CLGRNode.SelectSingleNode("./ServiceDate").InnerText
                            End If

                            ' Group lookups follow the same rule as line lookups: ListID and
                            ' FullName are read only when the Ref element is present.
                            If CLGRNode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If CLGRNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then
                                    .OverrideUOMSetRef_ListID = CLGRNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                End If
                                If CLGRNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then
                                    .OverrideUOMSetRef_FullName = CLGRNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                            End If

                            If CLGRNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then
                                .UnitOfMeasure = CLGRNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If
                            ' Group custom fields are read before the nested lines, but nothing
                            ' below depends on them.
                            Dim groupDataExtRetList As XmlNodeList = CLGRNode.SelectNodes("./DataExtRet")
                            ' These are the group's own DataExtRet children. The DataExtRet
                            ' elements of its nested lines sit one level deeper and are not
                            ' matched by this path.
                            If groupDataExtRetList IsNot Nothing Then

                                ' Group custom fields also use "Item", matching the lines rather
                                ' than the memo header.
                                SetCustomFieldByTableNameQB("Item", groupDataExtRetList, _
                                    .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                    .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                    .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                            End If
                            'begin parseCLR (within parseCLGR)
                            Dim groupCLRNL As XmlNodeList = CLGRNode.SelectNodes("./CreditMemoLineRet")

                            ' This block reads the same fields as the top-level line loop. A field
                            ' added to one loop has to be added to the other, or grouped lines
                            ' will carry less data than top-level lines.
                            If groupCLRNL IsNot Nothing Then
                                ' j and tmpCLR here are declared inside the group loop's body, so
                                ' each group starts with fresh variables. They are separate from
                                ' the same-named variables of the top-level line block, whose If
                                ' block has already ended.
                                Dim j As Integer = 0
                                Dim tmpCLR As New CreditMemoLineRet
                                ' A group with no nested lines still gets added, with an empty
                                ' line list.
                                For j = 0 To groupCLRNL.Count - 1
                                    ' A new line object per pass; otherwise all grouped lines in
                                    ' this group would share one instance.
                                    tmpCLR = New CreditMemoLineRet
                                    ' Item(j) comes from this group's own list, so j counts only
                                    ' the lines inside the current group.
                                    Dim CLRNode As XmlNode = groupCLRNL.Item(j)
                                    ' Inside this With a leading dot means the grouped line. The
                                    ' group itself is reached by name as tmpCLGR, as in the
                                    ' GroupPARENT_IDKEY assignment after this block.
                                    With tmpCLR


                                        ' A grouped line's TxnLineID is its own. The group's
                                        ' TxnLineID is stored on the line separately, as
                                        ' GroupPARENT_IDKEY.
                                        If CLRNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                            .TxnLineID = CLRNode.SelectSingleNode("./TxnLineID").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                            ' Paths start at the grouped line, so this ItemRef
                                            ' cannot be confused with the group's ItemGroupRef,
                                            ' which is an element of the parent.
                                            If CLRNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then
                                                .ItemRef_ListID = CLRNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                            End If
                                            If CLRNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then
                                                .ItemRef_FullName = CLRNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                            End If
                                        End If


                                        If CLRNode.SelectSingleNode("./Desc") IsNot Nothing Then
                                            .Desc = CLRNode.SelectSingleNode("./Desc").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./Quantity") IsNot Nothing Then
                                            ' A grouped line keeps its own Quantity; the group's
                                            ' Quantity read above is not multiplied into it.
                                            .Quantity = CLRNode.SelectSingleNode("./Quantity").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then
                                            .UnitOfMeasure = CLRNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                            If CLRNode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then
                                                .OverrideUOMSetRef_ListID = CLRNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            End If
                                            If CLRNode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then
                                                .OverrideUOMSetRef_FullName = CLRNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                            End If
                                        End If


                                        If CLRNode.SelectSingleNode("./Rate") IsNot Nothing Then
                                            .Rate = CLRNode.SelectSingleNode("./Rate").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./RatePercent") IsNot Nothing Then
                                            .RatePercent = CLRNode.SelectSingleNode("./RatePercent").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                            If CLRNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                                                .ClassRef_ListID = CLRNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                            End If
                                            If CLRNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                                                .ClassRef_FullName = CLRNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                            End If
                                        End If


                                        If CLRNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                            ' The grouped line's Amount is stored as sent and is
                                            ' not rolled up into the group's TotalAmount.
                                            .Amount = CLRNode.SelectSingleNode("./Amount").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./TaxAmount") IsNot Nothing Then
                                            .TaxAmount = CLRNode.SelectSingleNode("./TaxAmount").InnerText
                                        End If


                                        ' On grouped lines too, InventorySiteRef feeds InvSiteRef_
                                        ' and InventorySiteLocationRef feeds InvSiteLocRef_.
                                        If CLRNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                            If CLRNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then
                                                .InvSiteRef_ListID = CLRNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            End If
                                            If CLRNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then
                                                .InvSiteRef_FullName = CLRNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                            End If
                                        End If


                                        If CLRNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                            If CLRNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then
                                                .InvSiteLocRef_ListID = CLRNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            End If
                                            If CLRNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then
                                                .InvSiteLocRef_FullName = CLRNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                            End If
                                        End If


                                        If CLRNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then
                                            .SerialNumber = CLRNode.SelectSingleNode("./SerialNumber").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./LotNumber") IsNot Nothing Then
                                            .LotNumber = CLRNode.SelectSingleNode("./LotNumber").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./ServiceDate") IsNot Nothing Then
                                            ' ServiceDate on grouped lines is raw text, the same
                                            ' as on top-level lines.
                                            .ServiceDate = CLRNode.SelectSingleNode("./ServiceDate").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                            ' The grouped line's tax code is read from the line
                                            ' only. Neither the group nor the memo header supplies
                                            ' one when it is missing.
                                            If CLRNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                                                .SalesTaxCodeRef_ListID = CLRNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            End If
                                            If CLRNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                                                .SalesTaxCodeRef_FullName = CLRNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                            End If
                                        End If


                                        If CLRNode.SelectSingleNode("./IsTaxable") IsNot Nothing Then
                                            .IsTaxable = CLRNode.SelectSingleNode("./IsTaxable").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./Other1") IsNot Nothing Then
                                            .Other1 = CLRNode.SelectSingleNode("./Other1").InnerText
                                        End If


                                        If CLRNode.SelectSingleNode("./Other2") IsNot Nothing Then
                                            .Other2 = CLRNode.SelectSingleNode("./Other2").InnerText
                                        End If


                                        ' Card input and result sections on grouped lines are
                                        ' independent, exactly as on top-level lines.
                                        If CLRNode.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                                            If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then
                                                    .CCTII_CreditCardNumber = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then
                                                    .CCTII_ExpirationMonth = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then
                                                    .CCTII_ExpirationYear = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then
                                                    .CCTII_NameOnCard = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then
                                                    .CCTII_CreditCardAddress = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then
                                                    .CCTII_CreditCardPostalCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then
                                                    .CCTII_CommercialCardCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then
                                                    .CCTII_TransactionMode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then
                                                    .CCTII_CreditCardTxnType = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                                End If
                                            End If
                                            If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then
                                                    .CCTRI_ResultCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then
                                                    .CCTRI_ResultMessage = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then
                                                    .CCTRI_CreditCardTransID = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then
                                                    .CCTRI_MerchantAccountNumber = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then
                                                    .CCTRI_AuthorizationCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then
                                                    .CCTRI_AVSStreet = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then
                                                    .CCTRI_AVSZip = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then
                                                    .CCTRI_CardSecurityCodeMatch = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then
                                                    .CCTRI_ReconBatchID = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then
                                                    .CCTRI_PaymentGroupingCode = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then
                                                    .CCTRI_PaymentStatus = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then
                                                    .CCTRI_TxnAuthorizationTime = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then
                                                    .CCTRI_TxnAuthorizationStamp = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                                End If
                                                If CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then
                                                    .CCTRI_ClientTransID = CLRNode.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                                                End If
                                            End If
                                        End If

                                        ' A grouped line's custom fields come only from that
                                        ' line's own DataExtRet children, not from the group's.
                                        Dim dataExtRetList2 As XmlNodeList = CLRNode.SelectNodes("./DataExtRet")
                                        If dataExtRetList2 IsNot Nothing Then

                                            ' Grouped lines use "Item" for custom fields, the same
                                            ' as top-level lines.
                                            SetCustomFieldByTableNameQB("Item", dataExtRetList2, _
                                                .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                                .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                                .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                                        End If

                                    End With
                                    ' After this assignment and the next, a grouped line carries
                                    ' two keys: the memo's TxnID here and the group's TxnLineID.
                                    ' It can therefore be matched both to its memo and to its
                                    ' group.
                                    tmpCLR.PARENT_IDKEY = d.TxnID
                                    ' GroupPARENT_IDKEY ties the line to its group through the
                                    ' group's TxnLineID. That value is read at the top of the
                                    ' group's With block, and the read must stay above this loop.
                                    ' A group without a TxnLineID gives its lines the default
                                    ' value.
                                    tmpCLR.GroupPARENT_IDKEY = tmpCLGR.TxnLineID
                                    ' Numbering restarts at 1 in each group and is independent of
                                    ' the top-level lines. A top-level line and a grouped line of
                                    ' the same memo can therefore both have SeqNum 1;
                                    ' GroupPARENT_IDKEY is what tells them apart.
                                    tmpCLR.SeqNum = j + 1
                                    ' This sits inside With tmpCLGR, so grouped lines go into the
                                    ' group's own creditMemoLineRetList, not into
                                    ' d.creditMemoLineRetList.
                                    .creditMemoLineRetList.Add(tmpCLR)
                                Next
                            End If
                            'end parseCLR

                        End With
                        ' Groups are numbered on their own, starting at 1, separately from both
                        ' kinds of line.
                        tmpCLGR.PARENT_IDKEY = d.TxnID
                        ' With two groups, k runs 0 and 1 and they get SeqNum 1 and 2, even if
                        ' top-level lines sit between them in the XML. CLGRNL holds only
                        ' CreditMemoLineGroupRet elements, so lines never take a position in this
                        ' count.
                        tmpCLGR.SeqNum = k + 1
                        ' The group is added only after all of its nested lines have been read. If
                        ' one of them throws, neither the group nor the memo is added.
                        d.creditMemoLineGroupRetList.Add(tmpCLGR)
                    Next
                End If
                'end parseCLGR

            End With
            ' The memo is added only after every header field, linked transaction, line and group
            ' has been read. An exception anywhere before this point skips the add, so the
            ' caller's list never holds a partly built memo.
            _creditMemoList.Add(d)

        Catch ex As Exception
            ' The exception stops here. It is logged and recorded as a sync error against
            ' TableNameQB, and the method then returns normally. The caller goes on to the next
            ' memo, and this one is simply missing from the list.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' The error record names this method and uses the exception message. No node detail is
            ' attached, so the failing memo has to be found from the message alone.
            NewError(TableNameQB, "WalkCreditMemoRet", ex.Message, "")
        End Try
    End Sub

End Class
