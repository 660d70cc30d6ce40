' Turns one purchase-order XML element into a PurchaseOrder object graph and appends it to a list
' the caller supplies. Header values come from direct child elements; repeated LinkedTxn,
' PurchaseOrderLineRet and PurchaseOrderLineGroupRet children become child objects in lists held
' by the order. Each child is stamped with the order's TxnID as PARENT_IDKEY and a 1-based SeqNum
' taken from its position in the document. Lines nested in a group are stored on the group and
' also carry the group's TxnLineID. The method uses shared state defined elsewhere: the gCancel
' flag, TableNameQB, the glog logger and NewError. The order is appended only after the whole
' element has been walked without an exception.
Imports System.Xml
Imports SDKDB10

Partial Public Class PurchaseOrders

#Region "Parse PurchaseOrderRet Xml file to List of Objects"
    ''' <summary>
    ''' The caller owns _purchaseOrderList and collects results across calls, so each successful
    ''' call adds exactly one entry. PurchaseOrderRet must be the order element itself, because
    ''' every XPath below starts with "./" and so matches only its direct children.
    ''' </summary>
    Public Sub WalkPurchaseOrderRet(ByVal PurchaseOrderRet As XmlNode, _
                                    ByVal _purchaseOrderList As List(Of PurchaseOrder))
        ' Every exception below is caught at the end of this method, including one from DateTimeFromQBToDB on
        ' a bad date or from Add on a list that is Nothing. The caller only sees the order missing
        ' from the list.
        Try
            ' gCancel is read only here, on entry. If it is raised while this order is being
            ' walked, this order still finishes and gets added. Only orders walked after the flag
            ' is set are skipped, silently and without an error record.
            If gCancel = True Then
                Return
            End If

            ' A Nothing node returns quietly, leaving the list unchanged and logging nothing. The
            ' failures caught at the end, by contrast, are logged and recorded.
            If PurchaseOrderRet Is Nothing Then
                Return
            End If

            ' The order is built completely in this local object and reaches the caller's list
            ' only at the last step. Properties whose elements are absent keep whatever defaults
            ' PurchaseOrder gives them.
            Dim paramPurchaseOrder As New PurchaseOrder
            ' Inside this With block a leading dot means paramPurchaseOrder. TxnID is read first,
            ' before any child object is created, because children copy it as their parent key.
            ' Each element is looked up twice: once to test that it is present and once to read
            ' InnerText, so a missing element is skipped instead of raising a null reference.
            ' TimeCreated, TimeModified, TxnDate, DueDate and ExpectedDate pass through
            ' DateTimeFromQBToDB; every other header value is copied as raw InnerText.
            With paramPurchaseOrder
                'Mandatory fields - always present in response Xml
                'TxnID
                If Not PurchaseOrderRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = PurchaseOrderRet.SelectSingleNode("./TxnID").InnerText
                'TimeCreated
                If Not PurchaseOrderRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(PurchaseOrderRet.SelectSingleNode("./TimeCreated").InnerText)
                'TimeModified
                If Not PurchaseOrderRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(PurchaseOrderRet.SelectSingleNode("./TimeModified").InnerText)
                'EditSequence
                If Not PurchaseOrderRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = PurchaseOrderRet.SelectSingleNode("./EditSequence").InnerText
                'TxnNumber
                If Not PurchaseOrderRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = PurchaseOrderRet.SelectSingleNode("./TxnNumber").InnerText


                'Optional Fields - not always present in response Xml

                'VendorRef
                If Not PurchaseOrderRet.SelectSingleNode("./VendorRef") Is Nothing Then
                    ' A VendorRef holding only one of ListID and FullName fills just that property
                    ' and leaves the other at its default. The outer test only saves the two inner
                    ' lookups when the whole block is absent.
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorRef/ListID") Is Nothing Then .VendorRef_ListID = PurchaseOrderRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorRef/FullName") Is Nothing Then .VendorRef_FullName = PurchaseOrderRet.SelectSingleNode("./VendorRef/FullName").InnerText
                End If
                'ClassRef
                If Not PurchaseOrderRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    ' This is the order-level ClassRef. Each line has its own ClassRef, which is
                    ' read further down into the line object and never overwrites this one.
                    If Not PurchaseOrderRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = PurchaseOrderRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = PurchaseOrderRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                'InventorySiteRef
                If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                    ' The InventorySiteRef element is stored in properties with the InvSiteRef_
                    ' prefix, so searching for the element name will not find where its values
                    ' land.
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                End If
                'InventorySiteLocationRef
                If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                    ' The InvSiteLocRef_ property names are reused on line objects for their own
                    ' InventorySiteLocationRef, but there they belong to the line and not to the
                    ' order.
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                End If
                'ShipToEntityRef
                If Not PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef") Is Nothing Then
                    ' This reference pair follows the same two-level test as the others. A
                    ' ShipToEntityRef element with neither child present changes nothing.
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/ListID") Is Nothing Then .ShipToEntityRef_ListID = PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/FullName") Is Nothing Then .ShipToEntityRef_FullName = PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/FullName").InnerText
                End If
                'TemplateRef
                If Not PurchaseOrderRet.SelectSingleNode("./TemplateRef") Is Nothing Then
                    ' Only ListID and FullName are taken from TemplateRef. Any other child element
                    ' under it is ignored.
                    If Not PurchaseOrderRet.SelectSingleNode("./TemplateRef/ListID") Is Nothing Then .TemplateRef_ListID = PurchaseOrderRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./TemplateRef/FullName") Is Nothing Then .TemplateRef_FullName = PurchaseOrderRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                'TxnDate
                If Not PurchaseOrderRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = DateTimeFromQBToDB(PurchaseOrderRet.SelectSingleNode("./TxnDate").InnerText)
                'RefNumber
                If Not PurchaseOrderRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = PurchaseOrderRet.SelectSingleNode("./RefNumber").InnerText
                'VendorAddress
                If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress") Is Nothing Then
                    ' Each address part is optional on its own. A VendorAddress holding only City
                    ' and State fills those two and leaves Addr1 through Addr5, PostalCode,
                    ' Country and Note untouched. An element that is present but empty has an
                    ' empty-string InnerText, which is assigned like any other value.
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr1") Is Nothing Then .VendorAddress_Addr1 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr1").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr2") Is Nothing Then .VendorAddress_Addr2 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr2").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr3") Is Nothing Then .VendorAddress_Addr3 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr3").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr4") Is Nothing Then .VendorAddress_Addr4 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr4").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr5") Is Nothing Then .VendorAddress_Addr5 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr5").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/City") Is Nothing Then .VendorAddress_City = PurchaseOrderRet.SelectSingleNode("./VendorAddress/City").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/State") Is Nothing Then .VendorAddress_State = PurchaseOrderRet.SelectSingleNode("./VendorAddress/State").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/PostalCode") Is Nothing Then .VendorAddress_PostalCode = PurchaseOrderRet.SelectSingleNode("./VendorAddress/PostalCode").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Country") Is Nothing Then .VendorAddress_Country = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Country").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Note") Is Nothing Then .VendorAddress_Note = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Note").InnerText
                End If
                'ShipAddress
                If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress") Is Nothing Then
                    ' ShipAddress fills its own ShipAddress_ property set, separate from the
                    ' VendorAddress_ properties, so one address never overwrites the other.
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then .ShipAddress_Addr1 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then .ShipAddress_Addr2 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then .ShipAddress_Addr3 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then .ShipAddress_Addr4 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then .ShipAddress_Addr5 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then .ShipAddress_City = PurchaseOrderRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then .ShipAddress_State = PurchaseOrderRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then .ShipAddress_PostalCode = PurchaseOrderRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then .ShipAddress_Country = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then .ShipAddress_Note = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                'TermsRef
                If Not PurchaseOrderRet.SelectSingleNode("./TermsRef") Is Nothing Then
                    ' TermsRef is read the same way as the other references, and its absence
                    ' leaves both TermsRef properties at their defaults.
                    If Not PurchaseOrderRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then .TermsRef_ListID = PurchaseOrderRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then .TermsRef_FullName = PurchaseOrderRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                'DueDate
                If Not PurchaseOrderRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = DateTimeFromQBToDB(PurchaseOrderRet.SelectSingleNode("./DueDate").InnerText)
                'ExpectedDate
                If Not PurchaseOrderRet.SelectSingleNode("./ExpectedDate") Is Nothing Then .ExpectedDate = DateTimeFromQBToDB(PurchaseOrderRet.SelectSingleNode("./ExpectedDate").InnerText)
                'ShipMethodRef
                If Not PurchaseOrderRet.SelectSingleNode("./ShipMethodRef") Is Nothing Then
                    ' Only the ListID and FullName of the shipping method are kept; nothing here
                    ' checks them against each other.
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/ListID") Is Nothing Then .ShipMethodRef_ListID = PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/FullName") Is Nothing Then .ShipMethodRef_FullName = PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                End If
                'FOB
                If Not PurchaseOrderRet.SelectSingleNode("./FOB") Is Nothing Then .FOB = PurchaseOrderRet.SelectSingleNode("./FOB").InnerText
                'TotalAmount
                If Not PurchaseOrderRet.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = PurchaseOrderRet.SelectSingleNode("./TotalAmount").InnerText
                'CurrencyRef
                If Not PurchaseOrderRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    ' CurrencyRef, ExchangeRate and TotalAmountInHomeCurrency are each copied
                    ' separately as text. Nothing here computes one from another or checks that
                    ' they agree.
                    If Not PurchaseOrderRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = PurchaseOrderRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = PurchaseOrderRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                'ExchangeRate
                If Not PurchaseOrderRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = PurchaseOrderRet.SelectSingleNode("./ExchangeRate").InnerText
                'TotalAmountInHomeCurrency
                If Not PurchaseOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency") Is Nothing Then .TotalAmountInHomeCurrency = PurchaseOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                'Memo
                If Not PurchaseOrderRet.SelectSingleNode("./Memo") Is Nothing Then .Memo = PurchaseOrderRet.SelectSingleNode("./Memo").InnerText
                'VendorMsg
                If Not PurchaseOrderRet.SelectSingleNode("./VendorMsg") Is Nothing Then .VendorMsg = PurchaseOrderRet.SelectSingleNode("./VendorMsg").InnerText
                'IsToBePrinted
                If Not PurchaseOrderRet.SelectSingleNode("./IsToBePrinted") Is Nothing Then .IsToBePrinted = PurchaseOrderRet.SelectSingleNode("./IsToBePrinted").InnerText
                'IsToBeEmailed
                If Not PurchaseOrderRet.SelectSingleNode("./IsToBeEmailed") Is Nothing Then .IsToBeEmailed = PurchaseOrderRet.SelectSingleNode("./IsToBeEmailed").InnerText
                'IsTaxIncluded
                If Not PurchaseOrderRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then .IsTaxIncluded = PurchaseOrderRet.SelectSingleNode("./IsTaxIncluded").InnerText
                'SalesTaxCodeRef
                If Not PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                    ' Flags such as IsToBePrinted and IsTaxIncluded above, and IsManuallyClosed
                    ' below, are assigned straight from InnerText. If those properties are not
                    ' String, VB converts the text on assignment, and text it cannot convert
                    ' throws into the Catch below.
                    If Not PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If Not PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                'Other1
                If Not PurchaseOrderRet.SelectSingleNode("./Other1") Is Nothing Then .Other1 = PurchaseOrderRet.SelectSingleNode("./Other1").InnerText
                'Other2
                If Not PurchaseOrderRet.SelectSingleNode("./Other2") Is Nothing Then .Other2 = PurchaseOrderRet.SelectSingleNode("./Other2").InnerText
                'IsManuallyClosed
                If Not PurchaseOrderRet.SelectSingleNode("./IsManuallyClosed") Is Nothing Then .IsManuallyClosed = PurchaseOrderRet.SelectSingleNode("./IsManuallyClosed").InnerText
                'IsFullyReceived
                If Not PurchaseOrderRet.SelectSingleNode("./IsFullyReceived") Is Nothing Then .IsFullyReceived = PurchaseOrderRet.SelectSingleNode("./IsFullyReceived").InnerText
                'ExternalGUID
                If Not PurchaseOrderRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = PurchaseOrderRet.SelectSingleNode("./ExternalGUID").InnerText
                'DataExtRet
                Dim DataExtRetNodeList As XmlNodeList = PurchaseOrderRet.SelectNodes("./DataExtRet")
                ' Only the order's own DataExtRet children match here; those inside line or group
                ' elements are handled with their owners further down. Because the test is only
                ' for Nothing, an empty match list is still passed on to
                ' SetCustomFieldByTableNameQB.
                If Not DataExtRetNodeList Is Nothing Then

                    ' TableNameQB selects the custom-field handling for the order itself, while
                    ' lines and groups below pass the fixed name "Item". The fifteen CustomField
                    ' properties are passed as arguments. If the matching parameters are ByRef, VB
                    ' copies the values back into the properties after the call returns.
                    SetCustomFieldByTableNameQB(TableNameQB, DataExtRetNodeList, _
                        .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                        .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                        .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If
                'LinkedTxn
                Dim linkedTxnNodeList As XmlNodeList = PurchaseOrderRet.SelectNodes("./LinkedTxn")
                ' Each LinkedTxn element becomes one LinkedTxn child of the order, taken in
                ' document order.
                If Not linkedTxnNodeList Is Nothing Then
                    Dim paramLinkedTxn As New LinkedTxn
                    For j As Integer = 0 To linkedTxnNodeList.Count - 1
                        ' A fresh object on every pass is required. Reusing one instance would put
                        ' the same reference into the list several times, and every entry would
                        ' then show the last element's values.
                        paramLinkedTxn = New LinkedTxn
                        ' Item(j), with j running from 0 to Count - 1, visits the elements in
                        ' document order. When Count is 0 the range 0 To -1 is empty and the body
                        ' never runs.
                        Dim linkedTxnNodeListItem As XmlNode = linkedTxnNodeList.Item(j)
                        ' Inside this With the dot means paramLinkedTxn, not the order. Unlike the
                        ' order's header dates, this TxnDate is copied as raw text without
                        ' DateTimeFromQBToDB, and Amount is copied as text too.
                        With paramLinkedTxn
                            'TxnID
                            If Not linkedTxnNodeListItem.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = linkedTxnNodeListItem.SelectSingleNode("./TxnID").InnerText
                            'TxnType
                            If Not linkedTxnNodeListItem.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = linkedTxnNodeListItem.SelectSingleNode("./TxnType").InnerText
                            'TxnDate
                            If Not linkedTxnNodeListItem.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = linkedTxnNodeListItem.SelectSingleNode("./TxnDate").InnerText
                            'RefNumber
                            If Not linkedTxnNodeListItem.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = linkedTxnNodeListItem.SelectSingleNode("./RefNumber").InnerText
                            'LinkType
                            If Not linkedTxnNodeListItem.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = linkedTxnNodeListItem.SelectSingleNode("./LinkType").InnerText
                            'Amount
                            If Not linkedTxnNodeListItem.SelectSingleNode("./Amount") Is Nothing Then .Amount = linkedTxnNodeListItem.SelectSingleNode("./Amount").InnerText
                        End With
                        ' After End With the dot means the order again, so this is the order's
                        ' TxnID, which was read at the top. If the order had no TxnID element, the
                        ' child gets whatever default TxnID holds.
                        paramLinkedTxn.PARENT_IDKEY = .TxnID
                        ' SeqNum is the 1-based position among this order's LinkedTxn elements.
                        ' Three such elements get 1, 2 and 3, so sorting by SeqNum restores
                        ' document order.
                        paramLinkedTxn.SeqNum = j + 1
                        ' linkedTxnList must already exist on a new PurchaseOrder, since it is not
                        ' created here. A Nothing list makes Add throw, and the whole order is
                        ' then dropped by the Catch.
                        .linkedTxnList.Add(paramLinkedTxn)
                    Next
                End If
                'PurchaseOrderLineRet
                Dim purchaseOrderLineRetNodeList As XmlNodeList = PurchaseOrderRet.SelectNodes("./PurchaseOrderLineRet")
                ' Only direct line children of the order match here. Lines inside a
                ' PurchaseOrderLineGroupRet are not direct children, so "./PurchaseOrderLineRet"
                ' does not pick them up and they are not read twice.
                If Not purchaseOrderLineRetNodeList Is Nothing Then
                    Dim j As Integer = 0
                    Dim paramPurchaseOrderLineRet As New PurchaseOrderLineRet
                    ' This j belongs to this If block and is separate from the For variable of the
                    ' LinkedTxn loop, so numbering of the order's lines starts again at 1.
                    For j = 0 To purchaseOrderLineRetNodeList.Count - 1
                        paramPurchaseOrderLineRet = New PurchaseOrderLineRet
                        Dim purchaseOrderLineRetNodeListItem As XmlNode = purchaseOrderLineRetNodeList.Item(j)
                        ' Inside this With the dot means the line object, until its End With.
                        ' After that, the dot returns to the order.
                        With paramPurchaseOrderLineRet
                            'TxnLineID
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./TxnLineID").InnerText
                            'ItemRef
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef") Is Nothing Then
                                ' The line's ItemRef is read with the same two-level test as the
                                ' order-level references. A line without ItemRef keeps both item
                                ' properties at their defaults.
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/ListID").InnerText
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            'ManufacturerPartNumber
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ManufacturerPartNumber") Is Nothing Then .ManufacturerPartNumber = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ManufacturerPartNumber").InnerText
                            'Desc
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Desc") Is Nothing Then .Desc = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Desc").InnerText
                            'Quantity
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Quantity").InnerText
                            'UnitOfMeasure
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnitOfMeasure").InnerText
                            'OverrideUOMSetRef
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                ' The OverrideUOMSetRef of a line is optional and, when present,
                                ' is stored next to the line's UnitOfMeasure text read just above
                                ' it.
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            'Rate
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Rate") Is Nothing Then
                                ' Rate is handled as a String here, since Contains and Replace are
                                ' called on it right after.
                                .Rate = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Rate").InnerText
                                ' The percent sign is removed from a percentage rate so that only
                                ' the number is stored. For example, "12.5%" becomes "12.5", while
                                ' "40" is left as it is. An empty Rate element gives an empty
                                ' string, for which Contains is False.
                                If .Rate.Contains("%") Then .Rate = .Rate.Replace("%", "")
                            End If
                            'ClassRef
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef") Is Nothing Then
                                ' This ClassRef belongs to the line and is stored on the line
                                ' object. It leaves the order-level ClassRef properties untouched.
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/ListID").InnerText
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            'Amount
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Amount") Is Nothing Then .Amount = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Amount").InnerText
                            'CustomerRef
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef") Is Nothing Then
                                ' CustomerRef is optional per line. ServiceDate, read just after
                                ' this block, is stored as raw text and does not pass through
                                ' DateTimeFromQBToDB.
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            'ServiceDate
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ServiceDate").InnerText
                            'SalesTaxCodeRef
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                ' The line's SalesTaxCodeRef fills the line's own properties,
                                ' independent of the order-level SalesTaxCodeRef read earlier.
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            'ReceivedQuantity
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ReceivedQuantity") Is Nothing Then .ReceivedQuantity = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ReceivedQuantity").InnerText
                            'IsBilled
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsBilled") Is Nothing Then .IsBilled = purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsBilled").InnerText
                            'Other1
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other1") Is Nothing Then .Other1 = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other1").InnerText
                            'Other2
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other2") Is Nothing Then .Other2 = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other2").InnerText
                            'IsManuallyClosed
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsManuallyClosed") Is Nothing Then .IsManuallyClosed = purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsManuallyClosed").InnerText
                            'UnbilledQuantity
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnbilledQuantity") Is Nothing Then .UnbilledQuantity = purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnbilledQuantity").InnerText
                            'InventorySiteLocationRef
                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                ' The InventorySiteLocationRef of a line fills the line's
                                ' InvSiteLocRef_ properties. A line without it keeps their
                                ' defaults, even when the order itself has one.
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            'DataExtRet
                            Dim purchaseOrderLineRetDataExtRetNodeList As XmlNodeList = purchaseOrderLineRetNodeListItem.SelectNodes("./DataExtRet")
                            ' Only DataExtRet elements directly under this line are collected, so
                            ' custom fields of one line never spill into another line or into the
                            ' order.
                            If Not purchaseOrderLineRetDataExtRetNodeList Is Nothing Then
                                ' Lines use the fixed name "Item" here instead of TableNameQB, and
                                ' their values go into the line's own fifteen CustomField
                                ' properties.
                                SetCustomFieldByTableNameQB("Item", purchaseOrderLineRetDataExtRetNodeList, _
                                    .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                    .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                    .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                            End If
                            'End DataExtRet
                        End With
                        ' Back in the order's With block, so .TxnID is the order's.
                        ' GroupPARENT_IDKEY is not set for direct lines and keeps its default,
                        ' which is one way to tell them apart from grouped lines.
                        paramPurchaseOrderLineRet.PARENT_IDKEY = .TxnID
                        ' Direct lines are numbered 1, 2, 3 and so on in document order. The
                        ' numbering is independent of the LinkedTxn numbers and of lines nested in
                        ' groups.
                        paramPurchaseOrderLineRet.SeqNum = j + 1
                        ' Direct lines go into the order's purchaseOrderLineRetList, which must
                        ' already exist on a new PurchaseOrder.
                        .purchaseOrderLineRetList.Add(paramPurchaseOrderLineRet)
                    Next
                End If
                'PurchaseOrderLineGroupRet
                Dim purchaseOrderLineGroupRetNodeList As XmlNodeList = PurchaseOrderRet.SelectNodes("./PurchaseOrderLineGroupRet")
                ' Each group element becomes a PurchaseOrderLineGroupRet child holding its own
                ' header values, its nested lines and its own custom fields.
                If Not purchaseOrderLineGroupRetNodeList Is Nothing Then
                    Dim j As Integer = 0
                    Dim paramPurchaseOrderLineGroupRet As New PurchaseOrderLineGroupRet
                    ' Groups are numbered by j in document order, independent of the numbering of
                    ' the direct lines.
                    For j = 0 To purchaseOrderLineGroupRetNodeList.Count - 1
                        ' A new group object is created on every pass, so each group keeps its own
                        ' values and its own nested line list.
                        paramPurchaseOrderLineGroupRet = New PurchaseOrderLineGroupRet
                        Dim purchaseOrderLineGroupRetNodeListItem As XmlNode = purchaseOrderLineGroupRetNodeList.Item(j)
                        ' Inside this With block the dot means the group. The nested line With
                        ' below changes the target only until its End With.
                        With paramPurchaseOrderLineGroupRet
                            'TxnLineID
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./TxnLineID").InnerText
                            'ItemGroupRef
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                ' The group's ItemGroupRef fills ItemGroupRef_ properties and
                                ' never the ItemRef_ properties used by lines.
                                If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then .ItemGroupRef_ListID = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then .ItemGroupRef_FullName = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            'Desc
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./Desc") Is Nothing Then .Desc = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./Desc").InnerText
                            'Quantity
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./Quantity").InnerText
                            'IsPrintItemsInGroup
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./IsPrintItemsInGroup") Is Nothing Then .IsPrintItemsInGroup = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            'TotalAmount
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./TotalAmount").InnerText
                            'ServiceDate
                            If Not purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = purchaseOrderLineGroupRetNodeListItem.SelectSingleNode("./ServiceDate").InnerText
                            'PurchaseOrderLineRet
                            Dim groupPurchaseOrderLineRetNodeList As XmlNodeList = purchaseOrderLineGroupRetNodeListItem.SelectNodes("./PurchaseOrderLineRet")
                            ' Only lines nested inside this group element are read here. Each is
                            ' parsed with the same fields as a direct line but is stored on the
                            ' group.
                            If Not groupPurchaseOrderLineRetNodeList Is Nothing Then
                                Dim k As Integer = 0
                                Dim paramPurchaseOrderLineRet As New PurchaseOrderLineRet
                                ' k starts at 0 again for every group, so grouped lines are
                                ' numbered per group. A group holding lines A, B and C gives them
                                ' 1, 2 and 3, even if the order also has direct lines numbered 1
                                ' and 2.
                                For k = 0 To groupPurchaseOrderLineRetNodeList.Count - 1
                                    paramPurchaseOrderLineRet = New PurchaseOrderLineRet
                                    Dim purchaseOrderLineRetNodeListItem As XmlNode = groupPurchaseOrderLineRetNodeList.Item(k)
                                    ' Within this innermost With the dot means the nested line.
                                    ' After its End With it means the group, not the order.
                                    With paramPurchaseOrderLineRet
                                        'TxnLineID
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./TxnLineID").InnerText
                                        'ItemRef
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef") Is Nothing Then
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                        'ManufacturerPartNumber
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ManufacturerPartNumber") Is Nothing Then .ManufacturerPartNumber = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ManufacturerPartNumber").InnerText
                                        'Desc
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Desc") Is Nothing Then .Desc = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Desc").InnerText
                                        'Quantity
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Quantity").InnerText
                                        'UnitOfMeasure
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnitOfMeasure").InnerText
                                        'OverrideUOMSetRef
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then .OverrideUOMSetRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then .OverrideUOMSetRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                        End If
                                        'Rate
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Rate") Is Nothing Then
                                            ' Grouped lines read Rate as a String, the same way as
                                            ' direct lines.
                                            .Rate = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Rate").InnerText
                                            ' The same percent removal applies here: "7%" becomes
                                            ' "7", and a rate without a percent sign is kept
                                            ' unchanged.
                                            If .Rate.Contains("%") Then .Rate = .Rate.Replace("%", "")
                                        End If
                                        'ClassRef
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef") Is Nothing Then
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        'Amount
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Amount") Is Nothing Then .Amount = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Amount").InnerText
                                        'CustomerRef
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef") Is Nothing Then
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/ListID").InnerText
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./CustomerRef/FullName").InnerText
                                        End If
                                        'ServiceDate
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ServiceDate").InnerText
                                        'SalesTaxCodeRef
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        'ReceivedQuantity
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./ReceivedQuantity") Is Nothing Then .ReceivedQuantity = purchaseOrderLineRetNodeListItem.SelectSingleNode("./ReceivedQuantity").InnerText
                                        'IsBilled
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsBilled") Is Nothing Then .IsBilled = purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsBilled").InnerText
                                        'Other1
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other1") Is Nothing Then .Other1 = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other1").InnerText
                                        'Other2
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other2") Is Nothing Then .Other2 = purchaseOrderLineRetNodeListItem.SelectSingleNode("./Other2").InnerText
                                        'IsManuallyClosed
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsManuallyClosed") Is Nothing Then .IsManuallyClosed = purchaseOrderLineRetNodeListItem.SelectSingleNode("./IsManuallyClosed").InnerText
                                        'UnbilledQuantity
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnbilledQuantity") Is Nothing Then .UnbilledQuantity = purchaseOrderLineRetNodeListItem.SelectSingleNode("./UnbilledQuantity").InnerText
                                        'InventorySiteLocationRef
                                        If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If Not purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = purchaseOrderLineRetNodeListItem.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        'DataExtRet
                                        Dim purchaseOrderLineRetDataExtRetNodeList As XmlNodeList = purchaseOrderLineRetNodeListItem.SelectNodes("./DataExtRet")
                                        If Not purchaseOrderLineRetDataExtRetNodeList Is Nothing Then
                                            SetCustomFieldByTableNameQB("Item", purchaseOrderLineRetDataExtRetNodeList, _
                                                .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                                .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                                .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                                        End If
                                        'End DataExtRet
                                    End With
                                    ' GroupPARENT_IDKEY ties the line to its group through the
                                    ' group's TxnLineID, which was read at the top of the group's
                                    ' With block. A group without a TxnLineID element passes on
                                    ' that property's default.
                                    paramPurchaseOrderLineRet.GroupPARENT_IDKEY = paramPurchaseOrderLineGroupRet.TxnLineID
                                    ' The order's TxnID is named explicitly because the enclosing
                                    ' With block here targets the group. A bare .TxnID would not
                                    ' refer to the order.
                                    paramPurchaseOrderLineRet.PARENT_IDKEY = paramPurchaseOrder.TxnID
                                    ' k + 1 gives the line's 1-based position within its own group
                                    ' only.
                                    paramPurchaseOrderLineRet.SeqNum = k + 1
                                    ' The dot here means the group, so grouped lines go into the
                                    ' group's own purchaseOrderLineRetList, not the order's.
                                    ' Reading the order's list alone shows only the direct lines.
                                    .purchaseOrderLineRetList.Add(paramPurchaseOrderLineRet)
                                Next
                            End If
                            'DataExtRet
                            Dim purchaseOrderLineGroupRetDataExtRetNodeList As XmlNodeList = purchaseOrderLineGroupRetNodeListItem.SelectNodes("./DataExtRet")
                            ' This lookup runs after the nested lines, but "./DataExtRet" matches
                            ' only the group's own children. The DataExtRet elements inside its
                            ' lines were already handled above and are not read again.
                            If Not purchaseOrderLineGroupRetDataExtRetNodeList Is Nothing Then
                                ' Group custom fields also use the fixed name "Item" and fill the
                                ' group's fifteen CustomField properties.
                                SetCustomFieldByTableNameQB("Item", purchaseOrderLineGroupRetDataExtRetNodeList, _
                                    .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                    .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                    .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                            End If
                            'End DataExtRet
                        End With
                        ' The End With above returned the target to the order, so .TxnID here is
                        ' the order's TxnID.
                        paramPurchaseOrderLineGroupRet.PARENT_IDKEY = .TxnID
                        ' Groups get a 1-based SeqNum in document order: the second group element
                        ' gets 2.
                        paramPurchaseOrderLineGroupRet.SeqNum = j + 1
                        ' The group, together with the nested lines already added to it, is
                        ' attached to the order's purchaseOrderLineGroupRetList.
                        .purchaseOrderLineGroupRetList.Add(paramPurchaseOrderLineGroupRet)
                    Next
                End If
            End With

            ' This line is reached only when every step above ran without an exception. The
            ' caller's list therefore gains either a complete order with all its children or
            ' nothing at all.
            _purchaseOrderList.Add(paramPurchaseOrder)
        Catch ex As Exception
            ' Only ex.Message is logged, without the stack trace, so which field failed has to be
            ' worked out from the message text.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' NewError records the table name, the method name and the message. The exception is
            ' not rethrown, so the caller goes on with later orders.
            NewError(TableNameQB, "WalkPurchaseOrderRet", ex.Message, "")
        End Try
    End Sub 'WalkPurchaseOrderRet
#End Region 'Parse PurchaseOrderRet Xml file to List of Objects
End Class
