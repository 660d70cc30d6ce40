' Turns one estimate element from an XML response into an Estimate object and appends it to a list
' the caller supplies. Header fields are read first. Then the element's direct LinkedTxn,
' EstimateLineRet and EstimateLineGroupRet children become child objects, and lines nested inside
' each group become children of that group. Every child gets PARENT_IDKEY from the estimate's
' TxnID and a 1-based SeqNum from its position; nested group lines also get GroupPARENT_IDKEY from
' the group's TxnLineID. The method reads the shared gCancel flag before any work and reports
' failures through glog and NewError instead of throwing.
Imports SDKCore10.Module_SDKCore
Imports System.Xml
Partial Public Class Estimates

    ''' <summary>
    ''' Parameterless callback shape, so a handler of this type receives no details about the
    ''' cancellation.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Has the same parameter list as RecordEventEventHandler, but the two remain separate delegate
    ''' types, so each handler is bound to one or the other by its declared type.
    ''' </summary>
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Carries only a table name string.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    ''' <summary>
    ''' Both counts are plain Integers.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Carries a free-form status string.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

#Region "ImportSpecial"
    ''' <summary>
    ''' Builds an Estimate from EstimateRet and adds it to _estimateList only after every field and
    ''' child collection has been filled, so the list never receives a half-built estimate; on any
    ''' exception the object is dropped. A missing element leaves the matching property at whatever
    ''' value the Estimate constructor gave it. Every XPath here starts with "./", so it matches
    ''' direct children of the node being read and never deeper descendants.
    ''' </summary>
    Private Sub WalkEstimateRet(ByVal EstimateRet As XmlNode, ByVal _estimateList As List(Of Estimate))
        ' The Try covers the whole body, so any exception from XPath evaluation, a property
        ' setter, DateTimeFromQBToDB or SetCustomFieldByTableNameQB ends the walk of this estimate
        ' and is handled by the Catch below rather than reaching the caller.
        Try
            ' gCancel is read only here, at entry; once past this check the whole estimate is
            ' parsed and added even if the flag is set meanwhile. A cancelled call adds nothing
            ' and logs nothing.
            If gCancel Then : Exit Sub : End If
            ' A Nothing node returns quietly with no error entry, unlike a failure inside the Try
            ' body, which is logged.
            If EstimateRet Is Nothing Then : Exit Sub : End If

            ' The local shares its name with the type; inside the With block below a leading dot
            ' refers to this instance.
            Dim Estimate As New Estimate
            With Estimate
                ' TxnID is read before any child collection is built because every child copies it
                ' into PARENT_IDKEY at the moment the child is added; if the element is absent,
                ' the children receive the property's default value instead.
                If EstimateRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = EstimateRet.SelectSingleNode("./TxnID").InnerText
                ' Date and time elements go through DateTimeFromQBToDB. All other values are stored as the
                ' raw element text.
                If EstimateRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(EstimateRet.SelectSingleNode("./TimeCreated").InnerText)
                If EstimateRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(EstimateRet.SelectSingleNode("./TimeModified").InnerText)
                If EstimateRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = EstimateRet.SelectSingleNode("./EditSequence").InnerText
                If EstimateRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = EstimateRet.SelectSingleNode("./TxnNumber").InnerText
                ' Each reference element is checked before its ListID and FullName children, so a
                ' missing parent skips both; if the parent exists but one child is missing, only
                ' that property stays unset.
                If EstimateRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = EstimateRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = EstimateRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = EstimateRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = EstimateRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./TemplateRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./TemplateRef/ListID") IsNot Nothing Then .TemplateRef_ListID = EstimateRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./TemplateRef/FullName") IsNot Nothing Then .TemplateRef_FullName = EstimateRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(EstimateRet.SelectSingleNode("./TxnDate").InnerText)
                If EstimateRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = EstimateRet.SelectSingleNode("./RefNumber").InnerText
                ' Addr1 to Addr5, City, State, PostalCode, Country and Note each map to a property
                ' with the BillAddress_ prefix; the ShipAddress block below repeats the same
                ' layout with the ShipAddress_ prefix.
                If EstimateRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then .BillAddress_Addr1 = EstimateRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then .BillAddress_Addr2 = EstimateRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then .BillAddress_Addr3 = EstimateRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then .BillAddress_Addr4 = EstimateRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then .BillAddress_Addr5 = EstimateRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then .BillAddress_City = EstimateRet.SelectSingleNode("./BillAddress/City").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then .BillAddress_State = EstimateRet.SelectSingleNode("./BillAddress/State").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then .BillAddress_PostalCode = EstimateRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then .BillAddress_Country = EstimateRet.SelectSingleNode("./BillAddress/Country").InnerText
                    If EstimateRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then .BillAddress_Note = EstimateRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                If EstimateRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = EstimateRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = EstimateRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = EstimateRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = EstimateRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = EstimateRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = EstimateRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = EstimateRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = EstimateRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = EstimateRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If EstimateRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = EstimateRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                If EstimateRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = EstimateRet.SelectSingleNode("./IsActive").InnerText
                If EstimateRet.SelectSingleNode("./PONumber") IsNot Nothing Then .PONumber = EstimateRet.SelectSingleNode("./PONumber").InnerText
                If EstimateRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = EstimateRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = EstimateRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./DueDate") IsNot Nothing Then .DueDate = DateTimeFromQBToDB(EstimateRet.SelectSingleNode("./DueDate").InnerText)
                If EstimateRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = EstimateRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = EstimateRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./FOB") IsNot Nothing Then .FOB = EstimateRet.SelectSingleNode("./FOB").InnerText
                If EstimateRet.SelectSingleNode("./Subtotal") IsNot Nothing Then .Subtotal = EstimateRet.SelectSingleNode("./Subtotal").InnerText
                If EstimateRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = EstimateRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = EstimateRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./SalesTaxPercentage") IsNot Nothing Then .SalesTaxPercentage = EstimateRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                If EstimateRet.SelectSingleNode("./SalesTaxTotal") IsNot Nothing Then .SalesTaxTotal = EstimateRet.SelectSingleNode("./SalesTaxTotal").InnerText
                If EstimateRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = EstimateRet.SelectSingleNode("./TotalAmount").InnerText
                If EstimateRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = EstimateRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = EstimateRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = EstimateRet.SelectSingleNode("./ExchangeRate").InnerText
                If EstimateRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = EstimateRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                If EstimateRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = EstimateRet.SelectSingleNode("./Memo").InnerText
                If EstimateRet.SelectSingleNode("./CustomerMsgRef") IsNot Nothing Then
                    If EstimateRet.SelectSingleNode("./CustomerMsgRef/ListID") IsNot Nothing Then .CustomerMsgRef_ListID = EstimateRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./CustomerMsgRef/FullName") IsNot Nothing Then .CustomerMsgRef_FullName = EstimateRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./IsToBeEmailed") IsNot Nothing Then .IsToBeEmailed = EstimateRet.SelectSingleNode("./IsToBeEmailed").InnerText
                If EstimateRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = EstimateRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef") IsNot Nothing Then
                    ' The element CustomerSalesTaxCodeRef maps to properties spelled
                    ' CustSalesTaxCodeRef_, so a search by element name will not find them.
                    If EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") IsNot Nothing Then .CustSalesTaxCodeRef_ListID = EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    If EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") IsNot Nothing Then .CustSalesTaxCodeRef_FullName = EstimateRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If
                If EstimateRet.SelectSingleNode("./Other") IsNot Nothing Then .Other = EstimateRet.SelectSingleNode("./Other").InnerText
                ' Only DataExtRet elements that sit directly under the estimate feed the header
                ' custom fields; those under lines and groups are handled separately further down.
                Dim _DataExtRetList As XmlNodeList = EstimateRet.SelectNodes("./DataExtRet")
                If Not _DataExtRetList Is Nothing Then
                    ' The header custom fields use TableNameQB as the table name, the same value
                    ' the Catch passes to NewError. All fifteen CustomField properties go in order
                    ' 1 to 15, and the whole node list is handed over at once rather than one
                    ' DataExtRet at a time.
                    SetCustomFieldByTableNameQB(TableNameQB, _DataExtRetList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                ' Linked transactions are numbered by their document order among the estimate's
                ' direct LinkedTxn children.
                Dim LinkedTxnList As XmlNodeList = EstimateRet.SelectNodes("./LinkedTxn")
                Dim _i As Integer
                If Not LinkedTxnList Is Nothing Then
                    Dim LinkedTxn As New LinkedTxn
                    ' With an empty node list, Count - 1 is -1, so the loop body never runs and
                    ' linkedTxnList gains nothing.
                    For _i = 0 To LinkedTxnList.Count - 1
                        ' A fresh LinkedTxn on each iteration keeps the list entries distinct;
                        ' reusing the one created before the loop would add the same object
                        ' repeatedly, and every entry would end up holding the last node's values.
                        LinkedTxn = New LinkedTxn
                        Dim xnode As XmlNode = LinkedTxnList.Item(_i)
                        With LinkedTxn
                            If xnode.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = xnode.SelectSingleNode("./TxnID").InnerText
                            If xnode.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = xnode.SelectSingleNode("./TxnType").InnerText
                            ' Unlike the estimate's own TxnDate, the linked transaction's TxnDate
                            ' is stored as raw element text without going through
                            ' DateTimeFromQBToDB.
                            If xnode.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = xnode.SelectSingleNode("./TxnDate").InnerText
                            If xnode.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = xnode.SelectSingleNode("./RefNumber").InnerText
                            If xnode.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = xnode.SelectSingleNode("./LinkType").InnerText
                            If xnode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = xnode.SelectSingleNode("./Amount").InnerText
                        End With
                        ' This sits after the inner End With, so the leading dot in .TxnID binds
                        ' back to the estimate, not to the LinkedTxn.
                        LinkedTxn.PARENT_IDKEY = .TxnID
                        ' SeqNum is 1-based: the third LinkedTxn element, at index 2, gets SeqNum
                        ' 3.
                        LinkedTxn.SeqNum = _i + 1
                        .linkedTxnList.Add(LinkedTxn)
                    Next
                End If

                ' "./EstimateLineRet" selects only lines directly under the estimate; lines inside
                ' an EstimateLineGroupRet are not matched here, so no line is collected twice.
                Dim EstimateLineRetList As XmlNodeList = EstimateRet.SelectNodes("./EstimateLineRet")
                If Not EstimateLineRetList Is Nothing Then
                    Dim i As Integer = 0
                    Dim EstimateLineRet As New EstimateLineRet
                    For i = 0 To EstimateLineRetList.Count - 1
                        EstimateLineRet = New EstimateLineRet
                        Dim xnode As XmlNode = EstimateLineRetList.Item(i)
                        With EstimateLineRet
                            ' Line fields follow the header's pattern: each element that is
                            ' present sets one property, and absent ones leave the defaults.
                            If xnode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = xnode.SelectSingleNode("./TxnLineID").InnerText
                            If xnode.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = xnode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If xnode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = xnode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = xnode.SelectSingleNode("./Desc").InnerText
                            If xnode.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = xnode.SelectSingleNode("./Quantity").InnerText
                            If xnode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = xnode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If xnode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = xnode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If xnode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = xnode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = xnode.SelectSingleNode("./Rate").InnerText
                            If xnode.SelectSingleNode("./RatePercent") IsNot Nothing Then .RatePercent = xnode.SelectSingleNode("./RatePercent").InnerText
                            If xnode.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = xnode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If xnode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = xnode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = xnode.SelectSingleNode("./Amount").InnerText
                            If xnode.SelectSingleNode("./TaxAmount") IsNot Nothing Then .TaxAmount = xnode.SelectSingleNode("./TaxAmount").InnerText
                            ' InventorySiteRef and InventorySiteLocationRef map to properties
                            ' shortened to InvSiteRef_ and InvSiteLocRef_; the nested-line block
                            ' below uses the same mapping.
                            If xnode.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = xnode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If xnode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = xnode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = xnode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If xnode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = xnode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = xnode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If xnode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = xnode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./MarkupRate") IsNot Nothing Then .MarkupRate = xnode.SelectSingleNode("./MarkupRate").InnerText
                            If xnode.SelectSingleNode("./MarkupRatePercent") IsNot Nothing Then .MarkupRatePercent = xnode.SelectSingleNode("./MarkupRatePercent").InnerText
                            If xnode.SelectSingleNode("./Other1") IsNot Nothing Then .Other1 = xnode.SelectSingleNode("./Other1").InnerText
                            If xnode.SelectSingleNode("./Other2") IsNot Nothing Then .Other2 = xnode.SelectSingleNode("./Other2").InnerText
                            Dim _DataExtRetList1 As XmlNodeList = xnode.SelectNodes("./DataExtRet")
                            If Not _DataExtRetList1 Is Nothing Then
                                ' Line-level custom fields are resolved with the fixed table name
                                ' "Item" rather than TableNameQB, and only from DataExtRet
                                ' children of this line.
                                SetCustomFieldByTableNameQB("Item", _DataExtRetList1, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With

                        ' A direct line points to the estimate through PARENT_IDKEY and leaves
                        ' GroupPARENT_IDKEY unset, which is what distinguishes it from a line
                        ' nested in a group.
                        EstimateLineRet.PARENT_IDKEY = .TxnID
                        ' Direct lines are numbered 1, 2, 3 and so on in document order,
                        ' independently of LinkedTxn and group numbering.
                        EstimateLineRet.SeqNum = i + 1
                        ' Goes into the estimate's own line list; nested group lines go into each
                        ' group's list instead.
                        .estimateLineRetList.Add(EstimateLineRet)
                    Next
                End If

                ' Groups are processed after all direct lines, but each collection keeps its own
                ' counter, so this order does not affect any SeqNum value.
                Dim EstimateLineGroupRetList As XmlNodeList = EstimateRet.SelectNodes("./EstimateLineGroupRet")
                If Not EstimateLineGroupRetList Is Nothing Then
                    Dim j As Integer = 0
                    Dim EstimateLineGroupRet As New EstimateLineGroupRet
                    For j = 0 To EstimateLineGroupRetList.Count - 1
                        EstimateLineGroupRet = New EstimateLineGroupRet
                        Dim xnode As XmlNode = EstimateLineGroupRetList.Item(j)
                        With EstimateLineGroupRet
                            ' A group carries ItemGroupRef, IsPrintItemsInGroup and TotalAmount
                            ' instead of the rate, tax and inventory fields of a plain line.
                            If xnode.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = xnode.SelectSingleNode("./TxnLineID").InnerText
                            If xnode.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = xnode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If xnode.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = xnode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = xnode.SelectSingleNode("./Desc").InnerText
                            If xnode.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = xnode.SelectSingleNode("./Quantity").InnerText
                            If xnode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = xnode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If xnode.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If xnode.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = xnode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If xnode.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = xnode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            If xnode.SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then .IsPrintItemsInGroup = xnode.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            If xnode.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = xnode.SelectSingleNode("./TotalAmount").InnerText

                            ' Nested lines are selected relative to the group node, so each one
                            ' belongs only to the group it appears under.
                            Dim EstimateLineRetList2 As XmlNodeList = xnode.SelectNodes("./EstimateLineRet")
                            If Not EstimateLineRetList2 Is Nothing Then

                                Dim k As Integer = 0
                                Dim EstimateLineRet2 As New EstimateLineRet
                                ' k restarts at 0 for every group, so nested SeqNum starts again
                                ' at 1 in each group. For example, an estimate with two direct
                                ' lines and one group holding three lines yields direct SeqNum 1
                                ' and 2, group SeqNum 1, and nested SeqNum 1, 2 and 3.
                                For k = 0 To EstimateLineRetList2.Count - 1
                                    ' As with the other loops, a new instance on each pass keeps
                                    ' every list entry a separate object.
                                    EstimateLineRet2 = New EstimateLineRet
                                    Dim xnode2 As XmlNode = EstimateLineRetList2.Item(k)
                                    With EstimateLineRet2
                                        If xnode2.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = xnode2.SelectSingleNode("./TxnLineID").InnerText
                                        If xnode2.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                            If xnode2.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = xnode2.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If xnode2.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = xnode2.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                        If xnode2.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = xnode2.SelectSingleNode("./Desc").InnerText
                                        If xnode2.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = xnode2.SelectSingleNode("./Quantity").InnerText
                                        If xnode2.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = xnode2.SelectSingleNode("./UnitOfMeasure").InnerText
                                        If xnode2.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                            If xnode2.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = xnode2.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            If xnode2.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = xnode2.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                        End If
                                        If xnode2.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = xnode2.SelectSingleNode("./Rate").InnerText
                                        If xnode2.SelectSingleNode("./RatePercent") IsNot Nothing Then .RatePercent = xnode2.SelectSingleNode("./RatePercent").InnerText
                                        If xnode2.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                            If xnode2.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = xnode2.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If xnode2.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = xnode2.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        If xnode2.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = xnode2.SelectSingleNode("./Amount").InnerText
                                        If xnode2.SelectSingleNode("./TaxAmount") IsNot Nothing Then .TaxAmount = xnode2.SelectSingleNode("./TaxAmount").InnerText
                                        If xnode2.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                            If xnode2.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = xnode2.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            If xnode2.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = xnode2.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                        If xnode2.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                            If xnode2.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = xnode2.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If xnode2.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = xnode2.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        If xnode2.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                            If xnode2.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = xnode2.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If xnode2.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = xnode2.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        If xnode2.SelectSingleNode("./MarkupRate") IsNot Nothing Then .MarkupRate = xnode2.SelectSingleNode("./MarkupRate").InnerText
                                        If xnode2.SelectSingleNode("./MarkupRatePercent") IsNot Nothing Then .MarkupRatePercent = xnode2.SelectSingleNode("./MarkupRatePercent").InnerText
                                        If xnode2.SelectSingleNode("./Other1") IsNot Nothing Then .Other1 = xnode2.SelectSingleNode("./Other1").InnerText
                                        If xnode2.SelectSingleNode("./Other2") IsNot Nothing Then .Other2 = xnode2.SelectSingleNode("./Other2").InnerText
                                        ' This _DataExtRetList1 reads only DataExtRet children of
                                        ' the nested line, never those of the enclosing group.
                                        Dim _DataExtRetList1 As XmlNodeList = xnode2.SelectNodes("./DataExtRet")
                                        If Not _DataExtRetList1 Is Nothing Then
                                            SetCustomFieldByTableNameQB("Item", _DataExtRetList1, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                        End If
                                    End With

                                    ' Estimate is named explicitly because this line is still
                                    ' inside With EstimateLineGroupRet, where a leading dot binds
                                    ' to the group rather than to the estimate.
                                    EstimateLineRet2.PARENT_IDKEY = Estimate.TxnID
                                    ' Here the leading dot does bind to the group, so
                                    ' GroupPARENT_IDKEY takes the group's TxnLineID; if the group
                                    ' has no TxnLineID element, its nested lines get that
                                    ' property's default.
                                    EstimateLineRet2.GroupPARENT_IDKEY = .TxnLineID
                                    EstimateLineRet2.SeqNum = k + 1
                                    ' The nested line is added to the group's estimateLineRetList,
                                    ' not the estimate's, so the estimate's line list never
                                    ' includes grouped lines.
                                    .estimateLineRetList.Add(EstimateLineRet2)
                                Next
                            End If
                            ' Runs after the nested lines and uses "./", so only DataExtRet
                            ' children of the group itself fill the group's custom fields; the
                            ' nested lines' custom fields were filled separately above.
                            Dim _DataExtRetList2 As XmlNodeList = xnode.SelectNodes("./DataExtRet")
                            If Not _DataExtRetList2 Is Nothing Then
                                SetCustomFieldByTableNameQB("Item", _DataExtRetList2, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With

                        ' After the group's End With, the leading dot refers to the estimate
                        ' again, so every group gets the estimate's TxnID.
                        EstimateLineGroupRet.PARENT_IDKEY = .TxnID
                        EstimateLineGroupRet.SeqNum = j + 1
                        .estimateLineGroupRetList.Add(EstimateLineGroupRet)
                    Next
                End If
            End With

            ' Reached only when nothing above threw; this single Add is the only point where the
            ' estimate becomes visible to the caller.
            _estimateList.Add(Estimate)
        Catch ex As Exception
            ' The exception message is written to the log and recorded through NewError with
            ' TableNameQB and this method's name. The exception is not rethrown, so the method
            ' returns normally, just as if this estimate had been absent.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkEstimateRet", ex.Message, "")
        End Try
    End Sub

#End Region
End Class
