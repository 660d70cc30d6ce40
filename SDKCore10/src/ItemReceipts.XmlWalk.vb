Imports SDKDB10
Imports LSSchedulerServerController

Partial Public Class ItemReceipts

#Region "DB Walk QB Routines"
    ''' <summary>
    ''' Parses an add, modify or query response and appends one ItemReceipt per ItemReceiptRet to
    ''' the caller's list. A failure while loading the XML or reading the status is logged and
    ''' recorded through NewError, not rethrown, and leaves the list as it was.
    ''' </summary>
    Private Sub WalkItemReceiptQueryRs(ByVal _itemReceiptList As List(Of ItemReceipt), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' gCancel is shared state read before any parsing, so a run cancelled before this call
            ' returns at once with the caller's list untouched and nothing logged.
            If gCancel = True Then
                Exit Sub
            End If
            ' A new XmlDocument is built on every call, so nodes from an earlier response are
            ' never mixed into this walk, even though gResponseNode is later overwritten with a
            ' node from this document.
            Dim rXMLDoc As New System.Xml.XmlDocument
            ' An empty string selects the shared gResponse. A document that is not well-formed
            ' makes LoadXml throw, which the catch below handles.
            If _Response <> "" Then
                ' Text passed in by the caller wins whenever it is non-empty, so one routine
                ' serves both a response handed in directly and the last response left in
                ' gResponse.
                rXMLDoc.LoadXml(_Response)
            Else
                ' Nothing is de-duplicated. If gResponse still holds the same text, two calls with
                ' no response argument append the same receipts to the list twice.
                rXMLDoc.LoadXml(gResponse)
            End If
            ' GetElementsByTagName matches on the element's full name at any depth and returns
            ' matches in document order.
            Dim nl As Xml.XmlNodeList
            ' Add is tested before Mod, so if both flags are set the ModRs element is never looked
            ' for. With neither flag set, a query response is expected.
            If _AddRs Then
                ' An add call, with _AddRs True, looks only for ItemReceiptAddRs elements, even if
                ' the document also holds a query response.
                nl = rXMLDoc.GetElementsByTagName("ItemReceiptAddRs")
            ElseIf _ModRs Then
                nl = rXMLDoc.GetElementsByTagName("ItemReceiptModRs")
            Else
                ' The plain call WalkItemReceiptQueryRs(list), with both flags left False, ends up
                ' here.
                nl = rXMLDoc.GetElementsByTagName("ItemReceiptQueryRs")
            End If
            ' If no element matches, nothing is added and no error is raised. Only the first match
            ' is kept in gResponseNode.
            If nl.Count > 0 Then
                ' gResponseNode is shared, so code that reads it after this call sees the element
                ' chosen here. gStatusCode is only read below and never set in this method, so the
                ' status tested is whatever value was stored before the call.
                gResponseNode = nl.Item(0)
                ' A negative status skips every record. If the status cannot be converted to an
                ' integer, the conversion throws and the catch below handles it.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // starts the XPath at the document root rather than at
                    ' gResponseNode, so every ItemReceiptRet anywhere in the document is selected.
                    ' A response with three receipts yields three nodes.
                    Dim nList = gResponseNode.SelectNodes("//ItemReceiptRet")
                    Dim i As Integer
                    ' With no ItemReceiptRet nodes the range is 0 to -1, so the body never runs
                    ' and the list stays as it was.
                    For i = 0 To nList.Count - 1
                        ' Cancel is checked before each record, so receipts already walked stay in
                        ' the list when the run is cancelled.
                        If gCancel = True Then
                            ' Leaving here bypasses the Catch, so a cancel is neither logged nor
                            ' recorded as an error.
                            Exit Sub
                        End If
                        ' Nodes come back in document order, so receipts are appended in the order
                        ' they appear in the response, after any entries the list already held.
                        Dim aXmlNode As System.Xml.XmlNode = nList.Item(i)
                        ' WalkItemReceiptRet catches its own errors, so one bad record does not
                        ' stop the loop over the rest.
                        WalkItemReceiptRet(aXmlNode, _itemReceiptList)
                    Next
                End If
            End If
        Catch ex As Exception
            ' The entry is written at the gError level under gMyName, with the exception text
            ' appended to a fixed prefix.
            glog.LogEntry(gError, "Error Parsing ItemReceipt Table." + ex.Message, gMyName, False)
            ' The method then returns normally, so the caller learns of the failure only through
            ' the log and NewError, never through an exception.
            NewError(TableNameQB, "WalkItemReceipQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one ItemReceipt from an ItemReceiptRet node, with its linked transactions, expense
    ''' lines, item lines and item group lines, and appends it to the list. Every child element is
    ''' optional, and a missing one leaves that property as the ItemReceipt constructor set it.
    ''' </summary>
    Private Sub WalkItemReceiptRet(ByVal ItemReceiptRet As Xml.XmlNode, ByVal _itemReceiptList As List(Of ItemReceipt))
        ' This Try wraps the whole receipt, child lists included, so an exception while reading
        ' any single field discards this receipt and nothing else.
        Try
            ' Cancel is checked once per receipt, before any node is read. A cancel that arrives
            ' while this receipt is being built does not stop it.
            If gCancel = True Then
                Exit Sub
            End If
            ' A Nothing node adds no receipt and records no error.
            If ItemReceiptRet Is Nothing Then
                Exit Sub
            End If
            ' A new ItemReceipt per node means each list entry is its own object, with no field
            ' carried over from the previous receipt.
            Dim aItemReceipt As New ItemReceipt
            ' Inside this With, a bare member name means a member of aItemReceipt. Each nested
            ' With below redirects it to a line object, and after that nested End With it refers
            ' to the receipt again.
            With aItemReceipt
                ' TxnID has to be read before the line loops below, because each child record
                ' copies it into PARENT_IDKEY.
                If ItemReceiptRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    ' Each field is looked up twice, once to test and once to read. The ./ path
                    ' limits the search to direct children, so a TxnID inside a LinkedTxn or a
                    ' line is never taken as the receipt's own.
                    .TxnID = ItemReceiptRet.SelectSingleNode("./TxnID").InnerText
                End If
                If ItemReceiptRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    ' The raw text goes through DateTimeFromQBToDB before it is stored. If that
                    ' call throws for some input, the catch at the end drops the whole receipt.
                    .TimeCreated = DateTimeFromQBToDB(ItemReceiptRet.SelectSingleNode("./TimeCreated").InnerText)
                End If
                If ItemReceiptRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = DateTimeFromQBToDB(ItemReceiptRet.SelectSingleNode("./TimeModified").InnerText)
                End If
                If ItemReceiptRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    ' EditSequence is stored exactly as read, with no check that it is non-empty.
                    .EditSequence = ItemReceiptRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If ItemReceiptRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then
                    .TxnNumber = ItemReceiptRet.SelectSingleNode("./TxnNumber").InnerText
                End If
                ' The ref element is tested first, and then its ListID and FullName are read
                ' independently. A VendorRef holding only FullName leaves VendorRef_ListID as the
                ' constructor set it.
                If ItemReceiptRet.SelectSingleNode("./VendorRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./VendorRef/ListID") IsNot Nothing Then
                        .VendorRef_ListID = ItemReceiptRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    End If
                    If ItemReceiptRet.SelectSingleNode("./VendorRef/FullName") IsNot Nothing Then
                        .VendorRef_FullName = ItemReceiptRet.SelectSingleNode("./VendorRef/FullName").InnerText
                    End If
                End If
                ' Same two-part pattern as VendorRef: when one child of APAccountRef is missing,
                ' only that half stays unset.
                If ItemReceiptRet.SelectSingleNode("./APAccountRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./APAccountRef/ListID") IsNot Nothing Then
                        .APAccountRef_ListID = ItemReceiptRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    End If
                    If ItemReceiptRet.SelectSingleNode("./APAccountRef/FullName") IsNot Nothing Then
                        .APAccountRef_FullName = ItemReceiptRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                    End If
                End If
                ' TxnDate gets the same conversion as the two timestamps above, while the
                ' LinkedTxn dates further down do not.
                If ItemReceiptRet.SelectSingleNode("./TxnDate") IsNot Nothing Then
                    .TxnDate = DateTimeFromQBToDB(ItemReceiptRet.SelectSingleNode("./TxnDate").InnerText)
                End If
                If ItemReceiptRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then
                    ' Amounts are assigned straight from InnerText. This code does no parsing or
                    ' rounding of its own.
                    .TotalAmount = ItemReceiptRet.SelectSingleNode("./TotalAmount").InnerText
                End If
                If ItemReceiptRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then
                        .CurrencyRef_ListID = ItemReceiptRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If ItemReceiptRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then
                        .CurrencyRef_FullName = ItemReceiptRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If
                If ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/ListID") IsNot Nothing Then
                        .LiabilityAccountRef_ListID = ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/ListID").InnerText
                    End If
                    If ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/FullName") IsNot Nothing Then
                        .LiabilityAccountRef_FullName = ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/FullName").InnerText
                    End If
                End If
                If ItemReceiptRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then
                    .ExchangeRate = ItemReceiptRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                ' The home-currency total is copied as sent. Nothing here checks it against
                ' TotalAmount times ExchangeRate, so TotalAmount 100 with ExchangeRate 1.5 is
                ' stored beside whatever home total the response gives.
                If ItemReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then
                    .TotalAmountInHomeCurrency = ItemReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                End If
                If ItemReceiptRet.SelectSingleNode("./RefNumber") IsNot Nothing Then
                    .RefNumber = ItemReceiptRet.SelectSingleNode("./RefNumber").InnerText
                End If
                ' An element that is present but empty still overwrites the property, with empty
                ' text, whereas a missing element leaves the constructor value.
                If ItemReceiptRet.SelectSingleNode("./Memo") IsNot Nothing Then
                    .Memo = ItemReceiptRet.SelectSingleNode("./Memo").InnerText
                End If
                ' ./ keeps this header SalesTaxCodeRef apart from the SalesTaxCodeRef elements
                ' inside expense and item lines, which are read into the line objects.
                If ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                        .SalesTaxCodeRef_ListID = ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    End If
                    If ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                        .SalesTaxCodeRef_FullName = ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    End If
                End If
                If ItemReceiptRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then
                    ' ExternalGUID is copied as text, with no format check.
                    .ExternalGUID = ItemReceiptRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                ' Header custom fields are resolved under the ItemReceipt table name. The custom
                ' fields on the lines further down use the Item table name instead.
                Dim nodelist = ItemReceiptRet.SelectNodes("./DataExtRet")

                ' SelectNodes returns an empty list, not Nothing, when there is no DataExtRet
                ' child. This guard therefore does not skip the call, and
                ' SetCustomFieldByTableNameQB is then given an empty list.
                If nodelist IsNot Nothing Then
                    ' The fifteen header custom field properties are passed in slot order 1 to 15.
                    ' Which DataExtRet lands in which slot is decided inside
                    ' SetCustomFieldByTableNameQB, not here.
                    SetCustomFieldByTableNameQB(TableNameQB, nodelist, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                   .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                   .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                ' The one nodelist variable is reused for each child kind, so after this line it
                ' no longer holds the header DataExtRet nodes.
                nodelist = ItemReceiptRet.SelectNodes("./LinkedTxn")

                ' A receipt with no LinkedTxn children gives an empty list, so the loop below runs
                ' zero times and linkedTxnList gets nothing.
                If nodelist IsNot Nothing Then
                    ' A fresh LinkedTxn is created on every pass. Reusing one instance would make
                    ' every list entry point at the same object holding the last node's values.
                    Dim aLinkedTxn As New LinkedTxn
                    Dim j As Integer = 0
                    ' j starts at 0 and drives SeqNum below. The 0 given on the Dim is reset by
                    ' the For anyway.
                    For j = 0 To nodelist.Count - 1
                        aLinkedTxn = New LinkedTxn
                        Dim bXmlNode As System.Xml.XmlNode = nodelist.Item(j)
                        With aLinkedTxn
                            ' These paths are relative to the LinkedTxn node, so this TxnID is the
                            ' linked transaction's own ID, stored in the LinkedTxn object and
                            ' never in the receipt.
                            If bXmlNode.SelectSingleNode("./TxnID") IsNot Nothing Then
                                .TxnID = bXmlNode.SelectSingleNode("./TxnID").InnerText
                            End If
                            ' TxnType and LinkType are copied as text, with no check against a set
                            ' of allowed values.
                            If bXmlNode.SelectSingleNode("./TxnType") IsNot Nothing Then
                                .TxnType = bXmlNode.SelectSingleNode("./TxnType").InnerText
                            End If
                            If bXmlNode.SelectSingleNode("./TxnDate") IsNot Nothing Then
                                ' Linked transaction dates are kept as raw text, unlike the header
                                ' dates, which go through DateTimeFromQBToDB.
                                .TxnDate = bXmlNode.SelectSingleNode("./TxnDate").InnerText
                            End If
                            If bXmlNode.SelectSingleNode("./RefNumber") IsNot Nothing Then
                                .RefNumber = bXmlNode.SelectSingleNode("./RefNumber").InnerText
                            End If
                            If bXmlNode.SelectSingleNode("./LinkType") IsNot Nothing Then
                                .LinkType = bXmlNode.SelectSingleNode("./LinkType").InnerText
                            End If
                            If bXmlNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                ' A link's Amount is copied as text, the same as the header
                                ' amounts.
                                .Amount = bXmlNode.SelectSingleNode("./Amount").InnerText
                            End If
                        End With
                        ' Outside the inner With, .TxnID refers to the receipt, so the link is
                        ' keyed to its parent receipt and not to the linked transaction's own
                        ' TxnID.
                        aLinkedTxn.PARENT_IDKEY = .TxnID
                        ' SeqNum is the 1-based position in document order, so the third LinkedTxn
                        ' node gets 3.
                        aLinkedTxn.SeqNum = j + 1
                        ' Entries are appended in document order. The list has to exist once the
                        ' receipt is constructed; otherwise Add throws and the catch drops the
                        ' whole receipt.
                        .linkedTxnList.Add(aLinkedTxn)
                    Next
                End If
                nodelist = ItemReceiptRet.SelectNodes("./ExpenseLineRet")

                ' Nothing in the expense lines depends on the links read above. This block needs
                ' only the receipt's TxnID to be set already.
                If nodelist IsNot Nothing Then
                    Dim k As Integer = 0
                    Dim aExpensesLine As New ExpenseLineRet
                    For k = 0 To nodelist.Count - 1
                        ' Same as for linked transactions: a new object per node keeps the list
                        ' entries distinct.
                        aExpensesLine = New ExpenseLineRet
                        ' cXmlNode is one direct ExpenseLineRet of the receipt, and every path
                        ' below is relative to it.
                        Dim cXmlNode As System.Xml.XmlNode = nodelist.Item(k)
                        With aExpensesLine
                            ' The expense line's TxnLineID is only stored. Unlike a group's
                            ' TxnLineID, it is never copied into another record.
                            If cXmlNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                .TxnLineID = cXmlNode.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            If cXmlNode.SelectSingleNode("./AccountRef") IsNot Nothing Then
                                If cXmlNode.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then
                                    .AccountRef_ListID = cXmlNode.SelectSingleNode("./AccountRef/ListID").InnerText
                                End If
                                If cXmlNode.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then
                                    .AccountRef_FullName = cXmlNode.SelectSingleNode("./AccountRef/FullName").InnerText
                                End If
                            End If
                            If cXmlNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                .Amount = cXmlNode.SelectSingleNode("./Amount").InnerText
                            End If
                            If cXmlNode.SelectSingleNode("./Memo") IsNot Nothing Then
                                .Memo = cXmlNode.SelectSingleNode("./Memo").InnerText
                            End If
                            If cXmlNode.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If cXmlNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then
                                    .CustomerRef_ListID = cXmlNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If
                                If cXmlNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then
                                    .CustomerRef_FullName = cXmlNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If
                            If cXmlNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If cXmlNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                                    .ClassRef_ListID = cXmlNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If
                                If cXmlNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                                    .ClassRef_FullName = cXmlNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If
                            If cXmlNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If cXmlNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                                    .SalesTaxCodeRef_ListID = cXmlNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If
                                If cXmlNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                                    .SalesTaxCodeRef_FullName = cXmlNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If
                            ' BillableStatus is copied as text, with no check against allowed
                            ' values.
                            If cXmlNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then
                                .BillableStatus = cXmlNode.SelectSingleNode("./BillableStatus").InnerText
                            End If
                            If cXmlNode.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If cXmlNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then
                                    .SalesRepRef_ListID = cXmlNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                End If
                                If cXmlNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then
                                    .SalesRepRef_FullName = cXmlNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                End If
                            End If
                            ' Only DataExtRet elements directly under this expense line are taken,
                            ' so the receipt header's custom fields are not mixed in.
                            Dim nodelistcfs = cXmlNode.SelectNodes("./DataExtRet")
                            If nodelistcfs IsNot Nothing Then
                                ' Expense line custom fields are looked up under the Item table
                                ' name, the same as item lines and group lines.
                                SetCustomFieldByTableNameQB("Item", nodelistcfs, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                               .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                               .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' Keyed to the receipt's TxnID. Expense lines are numbered apart from the
                        ' other line kinds, so the first expense line and the first item line both
                        ' get SeqNum 1.
                        aExpensesLine.PARENT_IDKEY = .TxnID
                        aExpensesLine.SeqNum = k + 1
                        ' Expense lines are appended in document order, after any added earlier
                        ' for this same receipt object.
                        .expenseLineRetList.Add(aExpensesLine)
                    Next
                End If

                ' The ./ path takes only direct children, so item lines inside an ItemGroupLineRet
                ' are not collected here. They are attached to their group further down.
                nodelist = ItemReceiptRet.SelectNodes("./ItemLineRet")

                If nodelist IsNot Nothing Then
                    Dim l As Integer = 0
                    Dim aItemLineRet As New ItemLineRet
                    For l = 0 To nodelist.Count - 1
                        aItemLineRet = New ItemLineRet
                        ' dXmlNode is a direct ItemLineRet of the receipt. No GroupPARENT_IDKEY is
                        ' set for these lines, unlike the nested lines below, so it keeps its
                        ' constructor value.
                        Dim dXmlNode As System.Xml.XmlNode = nodelist.Item(l)
                        With aItemLineRet
                            If dXmlNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                .TxnLineID = dXmlNode.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then
                                    .ItemRef_ListID = dXmlNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then
                                    .ItemRef_FullName = dXmlNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then
                                    .SalesRepRef_ListID = dXmlNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then
                                    .SalesRepRef_FullName = dXmlNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then
                                    ' InventorySiteRef and InventorySiteLocationRef are stored in
                                    ' the InvSiteRef and InvSiteLocRef properties.
                                    .InvSiteRef_ListID = dXmlNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then
                                    .InvSiteRef_FullName = dXmlNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then
                                    .InvSiteLocRef_ListID = dXmlNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then
                                    .InvSiteLocRef_FullName = dXmlNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                            End If
                            ' SerialNumber and LotNumber are read independently. A line carrying
                            ' both has both stored, and nothing here checks that only one is
                            ' present.
                            If dXmlNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then
                                .SerialNumber = dXmlNode.SelectSingleNode("./SerialNumber").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./LotNumber") IsNot Nothing Then
                                .LotNumber = dXmlNode.SelectSingleNode("./LotNumber").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./Desc") IsNot Nothing Then
                                .Desc = dXmlNode.SelectSingleNode("./Desc").InnerText
                            End If
                            ' Quantity, UnitOfMeasure, Cost and Amount are copied as separate text
                            ' values. Nothing checks that Amount equals Quantity times Cost, so a
                            ' line with Quantity 2 and Cost 5 keeps whatever Amount the response
                            ' sent.
                            If dXmlNode.SelectSingleNode("./Quantity") IsNot Nothing Then
                                .Quantity = dXmlNode.SelectSingleNode("./Quantity").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then
                                .UnitOfMeasure = dXmlNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./Cost") IsNot Nothing Then
                                .Cost = dXmlNode.SelectSingleNode("./Cost").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                .Amount = dXmlNode.SelectSingleNode("./Amount").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then
                                    .CustomerRef_ListID = dXmlNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then
                                    .CustomerRef_FullName = dXmlNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                                    .ClassRef_ListID = dXmlNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                                    .ClassRef_FullName = dXmlNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                                    .SalesTaxCodeRef_ListID = dXmlNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                                    .SalesTaxCodeRef_FullName = dXmlNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then
                                .BillableStatus = dXmlNode.SelectSingleNode("./BillableStatus").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then
                                ' The LinkToTxn elements are stored in LinkedTxnID and
                                ' LinkedTxnLineID, so searching for the element names will not
                                ' find these properties.
                                .LinkedTxnID = dXmlNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            End If
                            ' LinkToTxnTxnLineID is read apart from LinkToTxnTxnID. A line holding
                            ' only one of them leaves the other property at its constructor value.
                            If dXmlNode.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then
                                .LinkedTxnLineID = dXmlNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            End If

                            ' The DataExtRet search is relative to this item line, so only its own
                            ' custom fields are passed on.
                            Dim nodelistCFs = dXmlNode.SelectNodes("./DataExtRet")
                            If nodelistCFs IsNot Nothing Then
                                SetCustomFieldByTableNameQB("Item", nodelistCFs, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                               .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                               .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' If the receipt had no TxnID element, every line receives whatever TxnID
                        ' the ItemReceipt constructor left.
                        aItemLineRet.PARENT_IDKEY = .TxnID
                        aItemLineRet.SeqNum = l + 1
                        ' Item lines are numbered 1, 2, 3 in document order. With two expense
                        ' lines and two item lines, both lists hold SeqNum 1 and 2.
                        .itemLineRetList.Add(aItemLineRet)
                    Next
                End If

                ' Group lines are read after the plain item lines. The loop variable l is declared
                ' again here, which is allowed because each If block has its own scope.
                nodelist = ItemReceiptRet.SelectNodes("./ItemGroupLineRet")

                If nodelist IsNot Nothing Then
                    Dim l As Integer = 0
                    Dim aItemGroupLineRet As New ItemGroupLineRet
                    For l = 0 To nodelist.Count - 1
                        aItemGroupLineRet = New ItemGroupLineRet
                        ' dXmlNode here is a direct ItemGroupLineRet of the receipt. It reuses the
                        ' name from the item-line block, but it is a new variable in this If
                        ' block's scope.
                        Dim dXmlNode As System.Xml.XmlNode = nodelist.Item(l)
                        With aItemGroupLineRet
                            ' The group's TxnLineID is read before the nested loop runs, and that
                            ' order matters, because each nested line copies it into
                            ' GroupPARENT_IDKEY.
                            If dXmlNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                .TxnLineID = dXmlNode.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            ' ItemGroupRef follows the same pattern as the other refs: its ListID
                            ' and FullName are read independently.
                            If dXmlNode.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If dXmlNode.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then
                                    .ItemGroupRef_ListID = dXmlNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                End If
                                If dXmlNode.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then
                                    .ItemGroupRef_FullName = dXmlNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                            End If
                            If dXmlNode.SelectSingleNode("./Desc") IsNot Nothing Then
                                .Desc = dXmlNode.SelectSingleNode("./Desc").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./Quantity") IsNot Nothing Then
                                .Quantity = dXmlNode.SelectSingleNode("./Quantity").InnerText
                            End If
                            If dXmlNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then
                                .UnitOfMeasure = dXmlNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If
                            ' A group carries TotalAmount rather than Cost or Amount. It is copied
                            ' as text and is not compared with the sum of its nested lines.
                            If dXmlNode.SelectSingleNode("./TotalAmount") IsNot Nothing Then
                                .TotalAmount = dXmlNode.SelectSingleNode("./TotalAmount").InnerText
                            End If
                            ' Only DataExtRet elements directly under the group are taken here.
                            ' Nested lines read their own inside the inner loop, so group fields
                            ' and line fields stay apart.
                            Dim nodelistCFs = dXmlNode.SelectNodes("./DataExtRet")
                            If nodelistCFs IsNot Nothing Then
                                SetCustomFieldByTableNameQB("Item", nodelistCFs, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                               .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                               .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' Groups get their own 1-based sequence, so the second group in a receipt
                        ' gets SeqNum 2 however many item lines came before it.
                        aItemGroupLineRet.PARENT_IDKEY = .TxnID
                        aItemGroupLineRet.SeqNum = l + 1
                        ' Item lines nested in a group go into that group's own list, not into the
                        ' receipt's itemLineRetList.
                        Dim itemLineRetNodeList = dXmlNode.SelectNodes("./ItemLineRet")
                        ' A group with no nested ItemLineRet gives an empty list here and is still
                        ' added, with an empty itemLineRetList.
                        If itemLineRetNodeList IsNot Nothing Then
                            Dim aItemLineRet As New ItemLineRet
                            Dim m As Integer = 0
                            For m = 0 To itemLineRetNodeList.Count - 1
                                ' eXMLNode is one nested line, and the ./ paths keep every read
                                ' inside it, so the TxnLineID read here is the line's own and not
                                ' the group's.
                                Dim eXMLNode As System.Xml.XmlNode = itemLineRetNodeList.Item(m)
                                ' A new instance is made per nested line so that the group's list
                                ' entries do not share one object.
                                aItemLineRet = New ItemLineRet
                                With aItemLineRet
                                    If eXMLNode.SelectSingleNode("./TxnLineID") IsNot Nothing Then
                                        .TxnLineID = eXMLNode.SelectSingleNode("./TxnLineID").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then
                                            .ItemRef_ListID = eXMLNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then
                                            .ItemRef_FullName = eXMLNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then
                                            .SalesRepRef_ListID = eXMLNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then
                                            .SalesRepRef_FullName = eXMLNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then
                                            .InvSiteRef_ListID = eXMLNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then
                                            .InvSiteRef_FullName = eXMLNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then
                                            .InvSiteLocRef_ListID = eXMLNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then
                                            .InvSiteLocRef_FullName = eXMLNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./SerialNumber") IsNot Nothing Then
                                        .SerialNumber = eXMLNode.SelectSingleNode("./SerialNumber").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./LotNumber") IsNot Nothing Then
                                        .LotNumber = eXMLNode.SelectSingleNode("./LotNumber").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./Desc") IsNot Nothing Then
                                        .Desc = eXMLNode.SelectSingleNode("./Desc").InnerText
                                    End If
                                    ' A nested line's amounts are stored on the line only. None of
                                    ' them is rolled into the group's TotalAmount here.
                                    If eXMLNode.SelectSingleNode("./Quantity") IsNot Nothing Then
                                        .Quantity = eXMLNode.SelectSingleNode("./Quantity").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then
                                        .UnitOfMeasure = eXMLNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./Cost") IsNot Nothing Then
                                        .Cost = eXMLNode.SelectSingleNode("./Cost").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./Amount") IsNot Nothing Then
                                        .Amount = eXMLNode.SelectSingleNode("./Amount").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then
                                            .CustomerRef_ListID = eXMLNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then
                                            .CustomerRef_FullName = eXMLNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then
                                            .ClassRef_ListID = eXMLNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then
                                            .ClassRef_FullName = eXMLNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                        If eXMLNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then
                                            .SalesTaxCodeRef_ListID = eXMLNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        End If
                                        If eXMLNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then
                                            .SalesTaxCodeRef_FullName = eXMLNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                    End If
                                    If eXMLNode.SelectSingleNode("./BillableStatus") IsNot Nothing Then
                                        .BillableStatus = eXMLNode.SelectSingleNode("./BillableStatus").InnerText
                                    End If
                                    ' Nested lines map the LinkToTxn elements to the same
                                    ' LinkedTxnID and LinkedTxnLineID properties as top-level item
                                    ' lines.
                                    If eXMLNode.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then
                                        .LinkedTxnID = eXMLNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    End If
                                    If eXMLNode.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then
                                        .LinkedTxnLineID = eXMLNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    End If

                                    ' A nested line's custom fields are resolved under the Item
                                    ' table name, like every other line kind.
                                    Dim nodelistCFs = eXMLNode.SelectNodes("./DataExtRet")
                                    If nodelistCFs IsNot Nothing Then
                                        SetCustomFieldByTableNameQB("Item", nodelistCFs, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, _
                                       .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, _
                                       .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                    End If

                                End With
                                ' PARENT_IDKEY is still the receipt's TxnID, because .TxnID
                                ' resolves against the outer With.
                                aItemLineRet.PARENT_IDKEY = .TxnID
                                ' The group is named explicitly because the nearest enclosing With
                                ' at this point is the receipt's. A group whose TxnLineID is 7
                                ' gives each nested line GroupPARENT_IDKEY 7 and the receipt's
                                ' TxnID, and a group with no TxnLineID passes on its constructor
                                ' value.
                                aItemLineRet.GroupPARENT_IDKEY = aItemGroupLineRet.TxnLineID
                                ' SeqNum restarts at 1 inside each group, so a group holding two
                                ' lines numbers them 1 and 2 even if an earlier group already used
                                ' those numbers.
                                aItemLineRet.SeqNum = m + 1
                                ' Nested lines are appended to the group's list in document order.
                                aItemGroupLineRet.itemLineRetList.Add(aItemLineRet)
                            Next
                        End If
                        ' The group is added only after its nested lines are attached. If reading
                        ' a nested line throws, neither the group nor the receipt is added.
                        .itemGroupLineRetList.Add(aItemGroupLineRet)
                    Next
                End If

            End With
            ' This line is reached only when everything above ran without an exception, so a
            ' receipt is never added half-built. A failing receipt is logged, recorded through
            ' NewError and skipped.
            _itemReceiptList.Add(aItemReceipt)
        Catch ex As Exception
            ' Only the exception message is logged, not the receipt's TxnID, so the log entry
            ' alone does not say which receipt failed. The source name here is a fixed string
            ' rather than gMyName.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            ' The routine name passed to NewError lets errors recorded from this walker be told
            ' apart from those recorded by the query walker.
            NewError(TableNameQB, "WalkItemReceiptRet", ex.Message, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Event handler signatures. The count handlers take the number sent so far and the total.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' This type has the same parameters as RecordEventEventHandler but is a separate delegate
    ''' type. An instance of one cannot be assigned where the other is expected without creating a
    ''' new delegate.
    ''' </summary>
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Takes the child table's name as a plain string and carries no count.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    ''' <summary>
    ''' Both parameters are Integer, so passing the total and the sent count in swapped order would
    ''' still compile. Call sites have to keep the sent-then-total order.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Carries a single status string and nothing else.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

End Class
