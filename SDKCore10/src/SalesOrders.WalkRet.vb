' Turns one sales order element of an XML response into a SalesOrder object and appends it to a
' list the caller supplies. WalkSalesOrderRet reads the header fields first, then the header
' custom fields, then linked transactions, top-level lines, and line groups with their nested
' lines. Each child object is attached to the order being built. Every child copies the header
' TxnID as PARENT_IDKEY and gets a 1-based SeqNum from its position in its own list. Nested group
' lines also carry the group's TxnLineID. Any exception is logged through glog and NewError, and
' that order is then left out of the list.
Partial Public Class SalesOrders

#Region "Common"


#End Region

#Region "QUERIES"

    ''' <summary>
    ''' Callers pass one SalesOrderRet node per call and the same list each time, so the list builds
    ''' up orders in call order. The method returns nothing; its only output is the appended
    ''' SalesOrder. No order is appended on cancel, on a Nothing node, or when any step throws.
    ''' </summary>
    Public Sub WalkSalesOrderRet(ByVal SalesOrderRet As Xml.XmlNode, _
                                 ByVal _salesOrderList As List(Of SalesOrder))
        ' One Try wraps the whole build, so a failure at any field, line or group abandons the
        ' entire order. The Catch below records the failure and returns normally, so a caller
        ' looping over many orders carries on with the next one.
        Try
            ' gCancel is a shared flag that is read only once, on entry. Setting it while a call
            ' is already past this check does not stop the current order. It only makes later
            ' calls return at once without adding anything.
            If gCancel Then Exit Sub
            ' A Nothing node returns quietly, with no log entry and no error record, unlike a
            ' failure inside the Try.
            If SalesOrderRet Is Nothing Then Exit Sub
            ' Properties are assigned only when their element is present. Any element missing from
            ' the XML leaves its property at whatever value a new SalesOrder starts with.
            Dim SalesOrderRow As New SalesOrder

            With SalesOrderRow
                ' TxnID is read before any child collection is built, because linked transactions,
                ' lines and groups all copy it as PARENT_IDKEY. If the element is absent, those
                ' children receive whatever TxnID holds on a new SalesOrder.
                If SalesOrderRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = SalesOrderRet.SelectSingleNode("./TxnID").InnerText 'As String 
                ' Date and time fields go through DateTimeFromQBToDB. The other header fields take InnerText
                ' as it stands.
                If SalesOrderRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(SalesOrderRet.SelectSingleNode("./TimeCreated").InnerText)
                If SalesOrderRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(SalesOrderRet.SelectSingleNode("./TimeModified").InnerText)
                If SalesOrderRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = SalesOrderRet.SelectSingleNode("./EditSequence").InnerText 'As String 
                If SalesOrderRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = SalesOrderRet.SelectSingleNode("./TxnNumber").InnerText 'As String 
                ' Reference blocks are read in two steps: the parent element is checked first,
                ' then ListID and FullName are checked separately. A reference that carries only
                ' one of the two fills just that property and leaves the other untouched.
                If SalesOrderRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = SalesOrderRet.SelectSingleNode("./CustomerRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = SalesOrderRet.SelectSingleNode("./CustomerRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = SalesOrderRet.SelectSingleNode("./ClassRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = SalesOrderRet.SelectSingleNode("./ClassRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./TemplateRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./TemplateRef/ListID") IsNot Nothing Then .TemplateRef_ListID = SalesOrderRet.SelectSingleNode("./TemplateRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./TemplateRef/FullName") IsNot Nothing Then .TemplateRef_FullName = SalesOrderRet.SelectSingleNode("./TemplateRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(SalesOrderRet.SelectSingleNode("./TxnDate").InnerText)
                If SalesOrderRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = SalesOrderRet.SelectSingleNode("./RefNumber").InnerText 'As String 
                ' Address parts map one to one onto flattened BillAddress_ properties. An address
                ' element with only some children present fills only those parts.
                If SalesOrderRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then .BillAddress_Addr1 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr1").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then .BillAddress_Addr2 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr2").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then .BillAddress_Addr3 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr3").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then .BillAddress_Addr4 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr4").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then .BillAddress_Addr5 = SalesOrderRet.SelectSingleNode("./BillAddress/Addr5").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then .BillAddress_City = SalesOrderRet.SelectSingleNode("./BillAddress/City").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then .BillAddress_State = SalesOrderRet.SelectSingleNode("./BillAddress/State").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then .BillAddress_PostalCode = SalesOrderRet.SelectSingleNode("./BillAddress/PostalCode").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then .BillAddress_Country = SalesOrderRet.SelectSingleNode("./BillAddress/Country").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then .BillAddress_Note = SalesOrderRet.SelectSingleNode("./BillAddress/Note").InnerText 'As String 
                End If
                ' The ship address follows the same pattern with ShipAddress_ properties. Bill and
                ' ship addresses are read independently, so either can be present without the
                ' other.
                If SalesOrderRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr1").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr2").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr3").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr4").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = SalesOrderRet.SelectSingleNode("./ShipAddress/Addr5").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = SalesOrderRet.SelectSingleNode("./ShipAddress/City").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = SalesOrderRet.SelectSingleNode("./ShipAddress/State").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = SalesOrderRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = SalesOrderRet.SelectSingleNode("./ShipAddress/Country").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = SalesOrderRet.SelectSingleNode("./ShipAddress/Note").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./PONumber") IsNot Nothing Then .PONumber = SalesOrderRet.SelectSingleNode("./PONumber").InnerText 'As String 
                If SalesOrderRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = SalesOrderRet.SelectSingleNode("./TermsRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = SalesOrderRet.SelectSingleNode("./TermsRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./DueDate") IsNot Nothing Then .DueDate = DateTimeFromQBToDB(SalesOrderRet.SelectSingleNode("./DueDate").InnerText)
                If SalesOrderRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = SalesOrderRet.SelectSingleNode("./SalesRepRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = SalesOrderRet.SelectSingleNode("./SalesRepRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./FOB") IsNot Nothing Then .FOB = SalesOrderRet.SelectSingleNode("./FOB").InnerText 'As String 
                If SalesOrderRet.SelectSingleNode("./ShipDate") IsNot Nothing Then .ShipDate = DateTimeFromQBToDB(SalesOrderRet.SelectSingleNode("./ShipDate").InnerText)
                If SalesOrderRet.SelectSingleNode("./ShipMethodRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./ShipMethodRef/ListID") IsNot Nothing Then .ShipMethodRef_ListID = SalesOrderRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ShipMethodRef/FullName") IsNot Nothing Then .ShipMethodRef_FullName = SalesOrderRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText 'As String 
                End If
                ' Amount, percentage and flag fields are assigned the raw element text. If the
                ' target property is not a string, Visual Basic converts the text on assignment.
                ' Text that cannot be converted throws into the Catch, which drops the whole
                ' order.
                If SalesOrderRet.SelectSingleNode("./Subtotal") IsNot Nothing Then .Subtotal = SalesOrderRet.SelectSingleNode("./Subtotal").InnerText
                If SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = SalesOrderRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./SalesTaxPercentage") IsNot Nothing Then .SalesTaxPercentage = SalesOrderRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                If SalesOrderRet.SelectSingleNode("./SalesTaxTotal") IsNot Nothing Then .SalesTaxTotal = SalesOrderRet.SelectSingleNode("./SalesTaxTotal").InnerText
                If SalesOrderRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = SalesOrderRet.SelectSingleNode("./TotalAmount").InnerText
                If SalesOrderRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = SalesOrderRet.SelectSingleNode("./CurrencyRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = SalesOrderRet.SelectSingleNode("./CurrencyRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = SalesOrderRet.SelectSingleNode("./ExchangeRate").InnerText
                If SalesOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = SalesOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                ' Flag elements such as IsManuallyClosed are copied the same way. A Boolean target
                ' accepts text such as "true" or "false" through that conversion.
                If SalesOrderRet.SelectSingleNode("./IsManuallyClosed") IsNot Nothing Then .IsManuallyClosed = SalesOrderRet.SelectSingleNode("./IsManuallyClosed").InnerText
                If SalesOrderRet.SelectSingleNode("./IsFullyInvoiced") IsNot Nothing Then .IsFullyInvoiced = SalesOrderRet.SelectSingleNode("./IsFullyInvoiced").InnerText
                If SalesOrderRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = SalesOrderRet.SelectSingleNode("./Memo").InnerText 'As String 
                If SalesOrderRet.SelectSingleNode("./CustomerMsgRef") IsNot Nothing Then
                    If SalesOrderRet.SelectSingleNode("./CustomerMsgRef/ListID") IsNot Nothing Then .CustomerMsgRef_ListID = SalesOrderRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./CustomerMsgRef/FullName") IsNot Nothing Then .CustomerMsgRef_FullName = SalesOrderRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then .IsToBePrinted = SalesOrderRet.SelectSingleNode("./IsToBePrinted").InnerText
                If SalesOrderRet.SelectSingleNode("./IsToBeEmailed") IsNot Nothing Then .IsToBeEmailed = SalesOrderRet.SelectSingleNode("./IsToBeEmailed").InnerText
                If SalesOrderRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = SalesOrderRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef") IsNot Nothing Then
                    ' The element is named CustomerSalesTaxCodeRef, but the properties are named
                    ' CustSalesTaxCodeRef_, so a search by element name will not find this
                    ' assignment.
                    If SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") IsNot Nothing Then .CustSalesTaxCodeRef_ListID = SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText 'As String 
                    If SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") IsNot Nothing Then .CustSalesTaxCodeRef_FullName = SalesOrderRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText 'As String 
                End If
                If SalesOrderRet.SelectSingleNode("./Other") IsNot Nothing Then .Other = SalesOrderRet.SelectSingleNode("./Other").InnerText 'As String 
                If SalesOrderRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = SalesOrderRet.SelectSingleNode("./ExternalGUID").InnerText 'As String 


                ' Header-level data extensions are passed with TableNameQB and the order's fifteen
                ' CustomField properties; the line and group calls further down pass the literal
                ' "Item" instead. The relative path selects only DataExtRet elements directly
                ' under the order, not those inside its lines or groups.
                If SalesOrderRet.SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, SalesOrderRet.SelectNodes("./DataExtRet"), .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                'LINKED TRANSACTION
                If SalesOrderRet.SelectNodes("./LinkedTxn") IsNot Nothing Then
                    ' The "./" prefix limits the match to LinkedTxn elements that are direct
                    ' children of this order. With none present, the list is empty and the loop
                    ' below does not run.
                    Dim oLinkedTxnList As Xml.XmlNodeList = SalesOrderRet.SelectNodes("./LinkedTxn")
                    Dim oLinkedTxn As LinkedTxn
                    ' The loop index also supplies SeqNum, so the entries keep the document order
                    ' of the LinkedTxn elements.
                    For i = 0 To oLinkedTxnList.Count - 1
                        oLinkedTxn = New LinkedTxn
                        With oLinkedTxnList.Item(i)
                            ' Each LinkedTxn element gets a fresh object, so a field missing in
                            ' one entry never carries over a value from the previous entry.
                            If oLinkedTxnList.Item(i).SelectSingleNode("./TxnID") IsNot Nothing Then oLinkedTxn.TxnID = oLinkedTxnList.Item(i).SelectSingleNode("./TxnID").InnerText 'As String 
                            If oLinkedTxnList.Item(i).SelectSingleNode("./TxnType") IsNot Nothing Then oLinkedTxn.TxnType = oLinkedTxnList.Item(i).SelectSingleNode("./TxnType").InnerText
                            ' Unlike the header dates, the linked transaction's TxnDate is stored
                            ' as its raw text, without DateTimeFromQBToDB.
                            If oLinkedTxnList.Item(i).SelectSingleNode("./TxnDate") IsNot Nothing Then oLinkedTxn.TxnDate = oLinkedTxnList.Item(i).SelectSingleNode("./TxnDate").InnerText
                            If oLinkedTxnList.Item(i).SelectSingleNode("./RefNumber") IsNot Nothing Then oLinkedTxn.RefNumber = oLinkedTxnList.Item(i).SelectSingleNode("./RefNumber").InnerText
                            If oLinkedTxnList.Item(i).SelectSingleNode("./LinkType") IsNot Nothing Then oLinkedTxn.LinkType = oLinkedTxnList.Item(i).SelectSingleNode("./LinkType").InnerText 'As String 
                            If oLinkedTxnList.Item(i).SelectSingleNode("./Amount") IsNot Nothing Then oLinkedTxn.Amount = oLinkedTxnList.Item(i).SelectSingleNode("./Amount").InnerText

                        End With
                        ' This assignment sits after End With for a reason. Here the leading dot
                        ' binds to SalesOrderRow again, whereas inside the inner With it would
                        ' bind to the XML node.
                        oLinkedTxn.PARENT_IDKEY = .TxnID
                        ' SeqNum is 1-based within this list only. For three LinkedTxn elements
                        ' the values are 1, 2 and 3, independent of the numbering used for lines
                        ' and groups.
                        oLinkedTxn.SeqNum = i + 1
                        ' Add is called without creating linkedTxnList here, so the list must
                        ' already exist on a new SalesOrder. Otherwise the call throws and the
                        ' Catch drops the order; the same holds for the line and group lists
                        ' below.
                        .linkedTxnList.Add(oLinkedTxn)
                    Next
                End If
                ' Only direct SalesOrderLineRet children are taken here. Lines that sit inside a
                ' SalesOrderLineGroupRet are read by the group loop below, so no line is collected
                ' twice.
                If SalesOrderRet.SelectNodes("./SalesOrderLineRet") IsNot Nothing Then
                    Dim oSalesOrderLineRetList As Xml.XmlNodeList = SalesOrderRet.SelectNodes("./SalesOrderLineRet")
                    Dim oSalesOrderLineRet As SalesOrderLineRet
                    ' The index i is reused from the linked transaction loop, but it restarts at 0
                    ' here, so line numbering does not continue from the linked transactions.
                    For i = 0 To oSalesOrderLineRetList.Count - 1
                        oSalesOrderLineRet = New SalesOrderLineRet
                        With oSalesOrderLineRetList.Item(i)
                            ' Line fields follow the same presence rule as the header: each
                            ' property is set only when its element exists under this line.
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./TxnLineID") IsNot Nothing Then oSalesOrderLineRet.TxnLineID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./TxnLineID").InnerText 'As String 
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then oSalesOrderLineRet.ItemRef_ListID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./ItemRef/ListID").InnerText 'As String 
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then oSalesOrderLineRet.ItemRef_FullName = oSalesOrderLineRetList.Item(i).SelectSingleNode("./ItemRef/FullName").InnerText 'As String 
                            End If
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Desc") IsNot Nothing Then oSalesOrderLineRet.Desc = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Desc").InnerText 'As String 
                            ' Quantity, Rate, RatePercent and Amount are assigned from text and
                            ' rely on the same implicit conversion as the header amounts. A value
                            ' that fails to convert drops the whole order, not just this line.
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Quantity") IsNot Nothing Then oSalesOrderLineRet.Quantity = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Quantity").InnerText
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then oSalesOrderLineRet.UnitOfMeasure = oSalesOrderLineRetList.Item(i).SelectSingleNode("./UnitOfMeasure").InnerText 'As String 
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then oSalesOrderLineRet.OverrideUOMSetRef_ListID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText 'As String 
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then oSalesOrderLineRet.OverrideUOMSetRef_FullName = oSalesOrderLineRetList.Item(i).SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText 'As String 
                            End If
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Rate") IsNot Nothing Then oSalesOrderLineRet.Rate = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Rate").InnerText
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./RatePercent") IsNot Nothing Then oSalesOrderLineRet.RatePercent = oSalesOrderLineRetList.Item(i).SelectSingleNode("./RatePercent").InnerText
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then oSalesOrderLineRet.ClassRef_ListID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./ClassRef/ListID").InnerText 'As String 
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then oSalesOrderLineRet.ClassRef_FullName = oSalesOrderLineRetList.Item(i).SelectSingleNode("./ClassRef/FullName").InnerText 'As String 
                            End If
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Amount") IsNot Nothing Then oSalesOrderLineRet.Amount = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Amount").InnerText
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                ' InventorySiteRef and InventorySiteLocationRef fill properties
                                ' whose names are shortened to InvSiteRef_ and InvSiteLocRef_.
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then oSalesOrderLineRet.InvSiteRef_ListID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteRef/ListID").InnerText 'As String 
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then oSalesOrderLineRet.InvSiteRef_FullName = oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteRef/FullName").InnerText 'As String 
                            End If
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then oSalesOrderLineRet.InvSiteLocRef_ListID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText 'As String 
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then oSalesOrderLineRet.InvSiteLocRef_FullName = oSalesOrderLineRetList.Item(i).SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText 'As String 
                            End If
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./SerialNumber") IsNot Nothing Then oSalesOrderLineRet.SerialNumber = oSalesOrderLineRetList.Item(i).SelectSingleNode("./SerialNumber").InnerText 'As String 
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./LotNumber") IsNot Nothing Then oSalesOrderLineRet.LotNumber = oSalesOrderLineRetList.Item(i).SelectSingleNode("./LotNumber").InnerText 'As String 
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then oSalesOrderLineRet.SalesTaxCodeRef_ListID = oSalesOrderLineRetList.Item(i).SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText 'As String 
                                If oSalesOrderLineRetList.Item(i).SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then oSalesOrderLineRet.SalesTaxCodeRef_FullName = oSalesOrderLineRetList.Item(i).SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText 'As String 
                            End If
                            ' A line's Invoiced and IsManuallyClosed are copied as text too. They
                            ' are kept separate from the header's IsFullyInvoiced and
                            ' IsManuallyClosed.
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Invoiced") IsNot Nothing Then oSalesOrderLineRet.Invoiced = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Invoiced").InnerText
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./IsManuallyClosed") IsNot Nothing Then oSalesOrderLineRet.IsManuallyClosed = oSalesOrderLineRetList.Item(i).SelectSingleNode("./IsManuallyClosed").InnerText
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Other1") IsNot Nothing Then oSalesOrderLineRet.Other1 = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Other1").InnerText 'As String 
                            If oSalesOrderLineRetList.Item(i).SelectSingleNode("./Other2") IsNot Nothing Then oSalesOrderLineRet.Other2 = oSalesOrderLineRetList.Item(i).SelectSingleNode("./Other2").InnerText 'As String
                            ' Line-level data extensions are passed with the literal table name
                            ' "Item" rather than TableNameQB. The helper therefore receives a
                            ' different table name for line custom fields than for header ones.
                            If oSalesOrderLineRetList.Item(i).SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", oSalesOrderLineRetList.Item(i).SelectNodes("./DataExtRet"), oSalesOrderLineRet.CustomField1, oSalesOrderLineRet.CustomField2, oSalesOrderLineRet.CustomField3, oSalesOrderLineRet.CustomField4, oSalesOrderLineRet.CustomField5, oSalesOrderLineRet.CustomField6, oSalesOrderLineRet.CustomField7, oSalesOrderLineRet.CustomField8, oSalesOrderLineRet.CustomField9, oSalesOrderLineRet.CustomField10, oSalesOrderLineRet.CustomField11, oSalesOrderLineRet.CustomField12, oSalesOrderLineRet.CustomField13, oSalesOrderLineRet.CustomField14, oSalesOrderLineRet.CustomField15)
                        End With
                        ' PARENT_IDKEY links each top-level line back to the order.
                        ' GroupPARENT_IDKEY is left unset for these lines, which is what tells
                        ' them apart from lines read inside a group.
                        oSalesOrderLineRet.PARENT_IDKEY = .TxnID
                        ' For an order with two top-level lines, the SeqNum values are 1 and 2.
                        oSalesOrderLineRet.SeqNum = i + 1
                        .salesOrderLineRetList.Add(oSalesOrderLineRet)
                    Next
                End If
                ' Groups are read after linked transactions and top-level lines. Each group
                ' collects its own nested lines before it is added to the order.
                If SalesOrderRet.SelectNodes("./SalesOrderLineGroupRet") IsNot Nothing Then
                    Dim oSalesOrderLineGroupRetList As Xml.XmlNodeList = SalesOrderRet.SelectNodes("./SalesOrderLineGroupRet")
                    Dim oSalesOrderLineGroupRet As SalesOrderLineGroupRet
                    For i = 0 To oSalesOrderLineGroupRetList.Count - 1
                        oSalesOrderLineGroupRet = New SalesOrderLineGroupRet
                        With oSalesOrderLineGroupRetList.Item(i)
                            ' The group's TxnLineID must be read before the nested-line loop,
                            ' because each nested line copies it as GroupPARENT_IDKEY.
                            If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./TxnLineID") IsNot Nothing Then oSalesOrderLineGroupRet.TxnLineID = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./TxnLineID").InnerText 'As String 
                            If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then oSalesOrderLineGroupRet.ItemGroupRef_ListID = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./ItemGroupRef/ListID").InnerText 'As String 
                                If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then oSalesOrderLineGroupRet.ItemGroupRef_FullName = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./ItemGroupRef/FullName").InnerText 'As String 
                            End If
                            If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./Desc") IsNot Nothing Then oSalesOrderLineGroupRet.Desc = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./Desc").InnerText 'As String 
                            If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./Quantity") IsNot Nothing Then oSalesOrderLineGroupRet.Quantity = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./Quantity").InnerText
                            ' IsPrintItemsInGroup and TotalAmount are copied from the group
                            ' element as text. The group total is taken as given and is not summed
                            ' from the nested lines.
                            If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then oSalesOrderLineGroupRet.IsPrintItemsInGroup = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            If oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./TotalAmount") IsNot Nothing Then oSalesOrderLineGroupRet.TotalAmount = oSalesOrderLineGroupRetList.Item(i).SelectSingleNode("./TotalAmount").InnerText
                            ' The path is relative to the group node, so only the lines under this
                            ' group are picked up.
                            If oSalesOrderLineGroupRetList.Item(i).SelectNodes("./SalesOrderLineRet") IsNot Nothing Then
                                Dim oSalesOrderLineRetList As Xml.XmlNodeList = oSalesOrderLineGroupRetList.Item(i).SelectNodes("./SalesOrderLineRet")
                                Dim oSalesOrderLineRet As SalesOrderLineRet
                                ' A separate counter ii numbers nested lines from 1 within each
                                ' group. It is independent of i, which numbers the groups
                                ' themselves.
                                For ii = 0 To oSalesOrderLineRetList.Count - 1
                                    ' Each nested line gets a fresh object, so no value carries
                                    ' over from a line in this group or from a previous group.
                                    oSalesOrderLineRet = New SalesOrderLineRet
                                    With oSalesOrderLineRetList.Item(ii)
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./TxnLineID") IsNot Nothing Then oSalesOrderLineRet.TxnLineID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./TxnLineID").InnerText 'As String 
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ItemRef") IsNot Nothing Then
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then oSalesOrderLineRet.ItemRef_ListID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ItemRef/ListID").InnerText 'As String 
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then oSalesOrderLineRet.ItemRef_FullName = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ItemRef/FullName").InnerText 'As String 
                                        End If
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Desc") IsNot Nothing Then oSalesOrderLineRet.Desc = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Desc").InnerText 'As String 
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Quantity") IsNot Nothing Then oSalesOrderLineRet.Quantity = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Quantity").InnerText
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then oSalesOrderLineRet.UnitOfMeasure = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./UnitOfMeasure").InnerText 'As String 
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then oSalesOrderLineRet.OverrideUOMSetRef_ListID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText 'As String 
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then oSalesOrderLineRet.OverrideUOMSetRef_FullName = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText 'As String 
                                        End If
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Rate") IsNot Nothing Then oSalesOrderLineRet.Rate = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Rate").InnerText
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./RatePercent") IsNot Nothing Then oSalesOrderLineRet.RatePercent = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./RatePercent").InnerText
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ClassRef") IsNot Nothing Then
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then oSalesOrderLineRet.ClassRef_ListID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ClassRef/ListID").InnerText 'As String 
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then oSalesOrderLineRet.ClassRef_FullName = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./ClassRef/FullName").InnerText 'As String 
                                        End If
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Amount") IsNot Nothing Then oSalesOrderLineRet.Amount = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Amount").InnerText
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then oSalesOrderLineRet.InvSiteRef_ListID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteRef/ListID").InnerText 'As String 
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then oSalesOrderLineRet.InvSiteRef_FullName = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteRef/FullName").InnerText 'As String 
                                        End If
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then oSalesOrderLineRet.InvSiteLocRef_ListID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText 'As String 
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then oSalesOrderLineRet.InvSiteLocRef_FullName = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText 'As String 
                                        End If
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SerialNumber") IsNot Nothing Then oSalesOrderLineRet.SerialNumber = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SerialNumber").InnerText 'As String 
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./LotNumber") IsNot Nothing Then oSalesOrderLineRet.LotNumber = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./LotNumber").InnerText 'As String 
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then oSalesOrderLineRet.SalesTaxCodeRef_ListID = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText 'As String 
                                            If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then oSalesOrderLineRet.SalesTaxCodeRef_FullName = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText 'As String 
                                        End If
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Invoiced") IsNot Nothing Then oSalesOrderLineRet.Invoiced = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Invoiced").InnerText
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./IsManuallyClosed") IsNot Nothing Then oSalesOrderLineRet.IsManuallyClosed = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./IsManuallyClosed").InnerText
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Other1") IsNot Nothing Then oSalesOrderLineRet.Other1 = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Other1").InnerText 'As String 
                                        If oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Other2") IsNot Nothing Then oSalesOrderLineRet.Other2 = oSalesOrderLineRetList.Item(ii).SelectSingleNode("./Other2").InnerText 'As String
                                        If oSalesOrderLineRetList.Item(ii).SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", oSalesOrderLineRetList.Item(ii).SelectNodes("./DataExtRet"), oSalesOrderLineRet.CustomField1, oSalesOrderLineRet.CustomField2, oSalesOrderLineRet.CustomField3, oSalesOrderLineRet.CustomField4, oSalesOrderLineRet.CustomField5, oSalesOrderLineRet.CustomField6, oSalesOrderLineRet.CustomField7, oSalesOrderLineRet.CustomField8, oSalesOrderLineRet.CustomField9, oSalesOrderLineRet.CustomField10, oSalesOrderLineRet.CustomField11, oSalesOrderLineRet.CustomField12, oSalesOrderLineRet.CustomField13, oSalesOrderLineRet.CustomField14, oSalesOrderLineRet.CustomField15)
                                    End With
                                    ' Inside the group's With block a leading dot would bind to
                                    ' the group's XML node, so the order's TxnID is taken
                                    ' explicitly from SalesOrderRow.
                                    oSalesOrderLineRet.PARENT_IDKEY = SalesOrderRow.TxnID
                                    ' GroupPARENT_IDKEY ties the nested line to its group through
                                    ' the group's TxnLineID. If the group had no TxnLineID
                                    ' element, this copies the group object's unset value.
                                    oSalesOrderLineRet.GroupPARENT_IDKEY = oSalesOrderLineGroupRet.TxnLineID
                                    ' For an order with one group holding three lines, the group
                                    ' gets SeqNum 1 and its lines get 1, 2 and 3. Top-level lines
                                    ' are numbered separately, also from 1.
                                    oSalesOrderLineRet.SeqNum = ii + 1
                                    ' Nested lines go into the group's own salesOrderLineRetList,
                                    ' not the order's. Code that needs every line of an order has
                                    ' to walk both lists.
                                    oSalesOrderLineGroupRet.salesOrderLineRetList.Add(oSalesOrderLineRet)
                                Next
                            End If
                            ' Group data extensions are read after the nested lines and, like line
                            ' extensions, are passed with the table name "Item".
                            If oSalesOrderLineGroupRetList.Item(i).SelectNodes("./DataExtRet") IsNot Nothing Then SetCustomFieldByTableNameQB("Item", oSalesOrderLineGroupRetList.Item(i).SelectNodes("./DataExtRet"), oSalesOrderLineGroupRet.CustomField1, oSalesOrderLineGroupRet.CustomField2, oSalesOrderLineGroupRet.CustomField3, oSalesOrderLineGroupRet.CustomField4, oSalesOrderLineGroupRet.CustomField5, oSalesOrderLineGroupRet.CustomField6, oSalesOrderLineGroupRet.CustomField7, oSalesOrderLineGroupRet.CustomField8, oSalesOrderLineGroupRet.CustomField9, oSalesOrderLineGroupRet.CustomField10, oSalesOrderLineGroupRet.CustomField11, oSalesOrderLineGroupRet.CustomField12, oSalesOrderLineGroupRet.CustomField13, oSalesOrderLineGroupRet.CustomField14, oSalesOrderLineGroupRet.CustomField15)
                        End With
                        ' Back outside the group's With, the leading dot again refers to
                        ' SalesOrderRow, so this copies the order's TxnID.
                        oSalesOrderLineGroupRet.PARENT_IDKEY = .TxnID
                        oSalesOrderLineGroupRet.SeqNum = i + 1
                        ' The group is added only after its nested lines and custom fields are in
                        ' place.
                        .salesOrderLineGroupRetList.Add(oSalesOrderLineGroupRet)
                    Next
                End If
            End With
            ' The order is appended only after every part has been read without an exception. The
            ' list therefore never receives a partly built order from this method.
            _salesOrderList.Add(SalesOrderRow)
        Catch ex As Exception
            ' The log entry holds only the exception message. The order's TxnID is not part of
            ' either record, so the failing order can be identified only from that message.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' NewError records the table name, the method name and the message. The exception is
            ' not rethrown, so a caller cannot tell from this method that an order was skipped.
            NewError(TableNameQB, "WalkSalesOrderRet", ex.Message, "")
        End Try
    End Sub

#End Region


End Class
