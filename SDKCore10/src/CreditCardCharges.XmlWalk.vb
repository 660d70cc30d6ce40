' Turns a credit card charge response in XML into CreditCardCharge objects, each holding its
' expense lines, item lines and item group lines. WalkCreditCardChargeQueryRs loads the XML from
' its argument or from gResponse, finds the Query, Add or Mod response element, and passes each
' CreditCardChargeRet node to WalkCreditCardChargeRet. That method builds one object and appends
' it to the caller's list. Both methods read shared state (gCancel, gStatusCode) and the first one
' writes gResponseNode, so the response and status must be set before the call. Errors are logged
' and recorded through NewError instead of being thrown, so the caller only sees a shorter list.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class CreditCardCharges

#Region "QB Table Functions"
    ''' <summary>
    ''' Fills _creditCardChargeList with one CreditCardCharge per CreditCardChargeRet found. It adds
    ''' to the list and does not clear it, so records already in the list stay. The optional flags
    ''' choose which response element to look for: _AddRs wins if both flags are True, and the Query
    ''' element is used when neither is set. A non-empty _Response is parsed in place of the shared
    ''' gResponse.
    ''' </summary>
    Private Sub WalkCreditCardChargeQueryRs(ByVal _creditCardChargeList As List(Of CreditCardCharge), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel that was requested before parsing returns at once and leaves the list
            ' untouched.
            If gCancel Then Exit Sub
            '
            ' Create an XMLDocument object
            Dim xmlDoc As New System.Xml.XmlDocument
            '
            ' This is the Response from the SDK with information in the xml format
            ' We load this into the xmldoc
            If _Response <> "" Then
                ' LoadXml throws on malformed text. The Catch below handles that, so bad input
                ' ends up as a logged error and not as an exception for the caller.
                xmlDoc.LoadXml(_Response)
            Else
                ' The shared response is the fallback when no explicit text is passed, so an empty
                ' _Response means "use whatever the last request left in gResponse".
                xmlDoc.LoadXml(gResponse)
            End If
            '
            ' Get a list of all the CreditCardChargeQueryRs
            Dim oNodeList As System.Xml.XmlNodeList
            ' Only one tag name is searched. For example, passing _AddRs = True on a document that
            ' holds only CreditCardChargeQueryRs gives an empty list, and nothing is added.
            If _AddRs = True Then
                oNodeList = xmlDoc.GetElementsByTagName("CreditCardChargeAddRs")

            ElseIf _ModRs = True Then
                oNodeList = xmlDoc.GetElementsByTagName("CreditCardChargeModRs")

            Else
                oNodeList = xmlDoc.GetElementsByTagName("CreditCardChargeQueryRs")

            End If
            '
            ' Check for and skip any error responses from QuickBooks.
            If oNodeList.Count > 0 Then
                ' Only the first matching response element is kept in the shared gResponseNode,
                ' which other code may read after this call.
                gResponseNode = oNodeList.Item(0)
                ' The status is taken from the shared gStatusCode, not from the node just found. A
                ' value of 0 or above lets the records be walked, and a negative value such as -1
                ' skips them without an error. Text that is not a number makes Convert.ToInt32
                ' throw, and the Catch below handles it.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    '
                    ' Create a node list for each CreditCardCharge Record returned from the query
                    Dim nodeCreditCardChargeRetList As System.Xml.XmlNodeList
                    Dim nodeCreditCardChargeRet As System.Xml.XmlNode
                    ' Setting this to Nothing first has no effect on the result because the next
                    ' statement always assigns it.
                    nodeCreditCardChargeRetList = Nothing
                    '
                    ' Get a list of all the CreditCardChargeRet
                    nodeCreditCardChargeRetList = gResponseNode.SelectNodes("//CreditCardChargeRet")
                    '
                    ' Walk thru the list of CreditCardChargeRet to gather each CreditCardCharge record in a node
                    Dim i As Integer
                    ' Count - 1 is -1 for an empty list, so the loop body never runs when the
                    ' response has no records.
                    For i = 0 To nodeCreditCardChargeRetList.Count - 1
                        ' Cancel is checked before each record. Records walked before the cancel
                        ' stay in the caller's list.
                        If gCancel Then Exit Sub
                        '
                        ' Get the CreditCardCharge node from the nodelist
                        nodeCreditCardChargeRet = nodeCreditCardChargeRetList.Item(i)
                        '
                        ' We have the CreditCardCharge, so walk through it.
                        WalkCreditCardChargeRet(nodeCreditCardChargeRet, _creditCardChargeList)
                    Next i
                End If
            End If

        Catch ex As Exception
            ' A failure here stops the walk. Records added before the exception remain in the
            ' list, and later records are not read.
            glog.LogEntry(gError, "Error Parsing CreditCardCharge Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkCreditCardChargeQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one CreditCardCharge from a CreditCardChargeRet node and appends it to the list only
    ''' at the very end. Any exception along the way drops the whole record, so a partly filled
    ''' object is never added. Each optional element is tested before it is read, so a missing
    ''' element leaves that property at its default.
    ''' </summary>
    Private Sub WalkCreditCardChargeRet(ByVal CreditCardChargeRet As System.Xml.XmlNode, ByVal _creditCardChargeList As List(Of CreditCardCharge))
        Try
            If gCancel Then Exit Sub
            ' A null node is ignored quietly, which makes it safe to pass the result of a lookup
            ' that may have found nothing.
            If CreditCardChargeRet Is Nothing Then Exit Sub

            ' The header fields must be filled before the line lists, because each line copies
            ' .TxnID as its PARENT_IDKEY. If TxnID is absent, every line gets the default value as
            ' its parent key.
            Dim ob As New CreditCardCharge
            With ob
                If CreditCardChargeRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = CreditCardChargeRet.SelectSingleNode("./TxnID").InnerText
                ' Timestamps and TxnDate are passed through DateTimeFromQBToDB before they are
                ' stored. The other header values are assigned as raw InnerText.
                If CreditCardChargeRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(CreditCardChargeRet.SelectSingleNode("./TimeCreated").InnerText)
                If CreditCardChargeRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(CreditCardChargeRet.SelectSingleNode("./TimeModified").InnerText)
                If CreditCardChargeRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CreditCardChargeRet.SelectSingleNode("./EditSequence").InnerText
                If CreditCardChargeRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = CreditCardChargeRet.SelectSingleNode("./TxnNumber").InnerText
                ' For each Ref element the parent is tested first. ListID and FullName are then
                ' read independently, so a reference that carries only one of the two still fills
                ' that one property.
                If CreditCardChargeRet.SelectSingleNode("./AccountRef") IsNot Nothing Then
                    If CreditCardChargeRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = CreditCardChargeRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    If CreditCardChargeRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = CreditCardChargeRet.SelectSingleNode("./AccountRef/FullName").InnerText
                End If
                If CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing Then
                    If CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing Then .PayeeEntityRef_ListID = CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing Then .PayeeEntityRef_FullName = CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If CreditCardChargeRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(CreditCardChargeRet.SelectSingleNode("./TxnDate").InnerText)
                ' Under Option Strict Off, InnerText is converted implicitly to the type of the
                ' target property. Text that cannot be converted throws, and the whole charge is
                ' then dropped by the Catch at the end.
                If CreditCardChargeRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = CreditCardChargeRet.SelectSingleNode("./Amount").InnerText
                If CreditCardChargeRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If CreditCardChargeRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = CreditCardChargeRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If CreditCardChargeRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = CreditCardChargeRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If CreditCardChargeRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = CreditCardChargeRet.SelectSingleNode("./ExchangeRate").InnerText
                If CreditCardChargeRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then .AmountInHomeCurrency = CreditCardChargeRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If CreditCardChargeRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = CreditCardChargeRet.SelectSingleNode("./RefNumber").InnerText
                If CreditCardChargeRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = CreditCardChargeRet.SelectSingleNode("./Memo").InnerText
                ' The boolean text from the response is assigned directly. How "true"/"false"
                ' becomes the property value depends on the property's declared type.
                If CreditCardChargeRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = CreditCardChargeRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                ' After this point only the repeated child lists remain. Each kind is read with a
                ' "./" XPath, so only direct children of this charge are matched.
                If CreditCardChargeRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = CreditCardChargeRet.SelectSingleNode("./ExternalGUID").InnerText
                Dim nodeList As System.Xml.XmlNodeList

                ' ExpenseLineRet
                Dim ndx As Integer
                ' SelectNodes returns an empty list when no expense lines exist, and then the loop
                ' does nothing. The IsNot Nothing test is only an extra guard.
                nodeList = CreditCardChargeRet.SelectNodes("./ExpenseLineRet")
                If nodeList IsNot Nothing Then
                    ndx = 0
                    ' The instance created here is replaced at the top of each pass. A new object
                    ' per line makes sure the list entries never share state.
                    Dim ii As New ExpenseLineRet
                    For ndx = 0 To nodeList.Count - 1
                        ii = New ExpenseLineRet
                        ' listRet is the single ExpenseLineRet node. All XPaths below are relative
                        ' to it, so values are never taken from a sibling line or from the header.
                        Dim listRet As System.Xml.XmlNode = nodeList.Item(ndx)
                        With ii
                            If listRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = listRet.SelectSingleNode("./TxnLineID").InnerText
                            If listRet.SelectSingleNode("./AccountRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = listRet.SelectSingleNode("./AccountRef/ListID").InnerText
                                If listRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = listRet.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = listRet.SelectSingleNode("./Amount").InnerText
                            If listRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = listRet.SelectSingleNode("./Memo").InnerText
                            If listRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = listRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If listRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = listRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = listRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                If listRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = listRet.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = listRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If listRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = listRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = listRet.SelectSingleNode("./BillableStatus").InnerText
                            If listRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = listRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If listRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = listRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            Dim DataNodeList As System.Xml.XmlNodeList = listRet.SelectNodes("./DataExtRet")
                            If DataNodeList IsNot Nothing Then
                                ' The DataExtRet nodes and the line's fifteen custom field
                                ' properties are handed to SetCustomFieldByTableNameQB with the
                                ' table name "Item". The same name is used for expense, item and
                                ' group lines.
                                SetCustomFieldByTableNameQB("Item", DataNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' This runs after the inner With ends, so .TxnID refers to the outer
                        ' charge (ob) and not to the line. This ties each line to its parent
                        ' charge.
                        ii.PARENT_IDKEY = .TxnID
                        ' SeqNum is 1-based and counts within this list only. The third
                        ' ExpenseLineRet (ndx 2) gets SeqNum 3, and item lines start again at 1.
                        ii.SeqNum = ndx + 1
                        .expenseLineRetList.Add(ii)
                    Next ndx
                End If
                ' ItemLineRet
                nodeList = CreditCardChargeRet.SelectNodes("./ItemLineRet")
                If nodeList IsNot Nothing Then
                    ndx = 0
                    Dim ii As New ItemLineRet
                    For ndx = 0 To nodeList.Count - 1
                        ii = New ItemLineRet
                        Dim listRet As System.Xml.XmlNode = nodeList.Item(ndx)
                        With ii
                            If listRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = listRet.SelectSingleNode("./TxnLineID").InnerText
                            If listRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = listRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                If listRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = listRet.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = listRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If listRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = listRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                ' The XML InventorySiteRef and InventorySiteLocationRef elements
                                ' map to the shorter InvSiteRef and InvSiteLocRef properties.
                                If listRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = listRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If listRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = listRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = listRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If listRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = listRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = listRet.SelectSingleNode("./SerialNumber").InnerText
                            If listRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = listRet.SelectSingleNode("./LotNumber").InnerText
                            If listRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = listRet.SelectSingleNode("./Desc").InnerText
                            ' Quantity, Cost and Amount are copied as text, with the same implicit
                            ' conversion as the header values.
                            If listRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = listRet.SelectSingleNode("./Quantity").InnerText
                            If listRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = listRet.SelectSingleNode("./UnitOfMeasure").InnerText
                            If listRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = listRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If listRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = listRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = listRet.SelectSingleNode("./Cost").InnerText
                            If listRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = listRet.SelectSingleNode("./Amount").InnerText
                            If listRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = listRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If listRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = listRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = listRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                If listRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = listRet.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = listRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If listRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = listRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = listRet.SelectSingleNode("./BillableStatus").InnerText
                            ' The XML element names LinkToTxnTxnID and LinkToTxnTxnLineID map to
                            ' the LinkedTxnID and LinkedTxnLineID properties.
                            If listRet.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = listRet.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            If listRet.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = listRet.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            Dim DataNodeList As System.Xml.XmlNodeList = listRet.SelectNodes("./DataExtRet")
                            If DataNodeList IsNot Nothing Then
                                SetCustomFieldByTableNameQB("Item", DataNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' As with expense lines, the parent key is the charge's TxnID, read
                        ' through the outer With.
                        ii.PARENT_IDKEY = .TxnID
                        ii.SeqNum = ndx + 1
                        ' Top-level item lines go to the charge's own itemLineRetList. Grouped
                        ' item lines go to their group's list instead.
                        .itemLineRetList.Add(ii)
                    Next ndx
                End If
                ' ItemGroupLineRet
                nodeList = CreditCardChargeRet.SelectNodes("./ItemGroupLineRet")

                ' Each item group line is built in two steps: first its own fields, then its
                ' nested item lines. The group is added to the charge only after its children are
                ' attached.
                If nodeList IsNot Nothing Then
                    Dim neededList As System.Xml.XmlNodeList
                    ndx = 0
                    Dim ii As New ItemGroupLineRet

                    For ndx = 0 To nodeList.Count - 1
                        ii = New ItemGroupLineRet
                        Dim listRet As System.Xml.XmlNode = nodeList.Item(ndx)
                        With ii
                            If listRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = listRet.SelectSingleNode("./TxnLineID").InnerText
                            If listRet.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = listRet.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If listRet.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = listRet.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If listRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = listRet.SelectSingleNode("./Desc").InnerText
                            If listRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = listRet.SelectSingleNode("./Quantity").InnerText
                            If listRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = listRet.SelectSingleNode("./UnitOfMeasure").InnerText
                            If listRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If listRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = listRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If listRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = listRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' A group carries a TotalAmount rather than a Cost/Amount pair. This
                            ' value is copied as given and is not computed from the child lines.
                            If listRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = listRet.SelectSingleNode("./TotalAmount").InnerText
                            Dim DataNodeList As System.Xml.XmlNodeList = listRet.SelectNodes("./DataExtRet")
                            If DataNodeList IsNot Nothing Then
                                SetCustomFieldByTableNameQB("Item", DataNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' A group line gets the charge's TxnID as parent key and a 1-based SeqNum
                        ' within the group list.
                        ii.PARENT_IDKEY = .TxnID
                        ii.SeqNum = ndx + 1
                        ' This query is relative to the group node, so it collects only the item
                        ' lines inside this group.
                        neededList = listRet.SelectNodes("./ItemLineRet")
                        If neededList IsNot Nothing Then
                            Dim iii As New ItemLineRet
                            ' k restarts at 0 for each group, so child SeqNum values restart too.
                            ' For example, a second group (SeqNum 2) with three children gives
                            ' them SeqNum 1, 2 and 3.
                            Dim k As Integer = 0
                            For k = 0 To neededList.Count - 1
                                Dim anotherListRet As System.Xml.XmlNode = neededList.Item(k)
                                iii = New ItemLineRet
                                With iii
                                    ' The child fields are read the same way as top-level item
                                    ' lines. Any change to the item line mapping above has to be
                                    ' repeated here to keep both kinds alike.
                                    If anotherListRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = anotherListRet.SelectSingleNode("./TxnLineID").InnerText
                                    If anotherListRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = anotherListRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = anotherListRet.SelectSingleNode("./ItemRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = anotherListRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = anotherListRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = anotherListRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = anotherListRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = anotherListRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = anotherListRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = anotherListRet.SelectSingleNode("./SerialNumber").InnerText
                                    If anotherListRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = anotherListRet.SelectSingleNode("./LotNumber").InnerText
                                    If anotherListRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = anotherListRet.SelectSingleNode("./Desc").InnerText
                                    If anotherListRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = anotherListRet.SelectSingleNode("./Quantity").InnerText
                                    If anotherListRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = anotherListRet.SelectSingleNode("./UnitOfMeasure").InnerText
                                    If anotherListRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = anotherListRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = anotherListRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = anotherListRet.SelectSingleNode("./Cost").InnerText
                                    If anotherListRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = anotherListRet.SelectSingleNode("./Amount").InnerText
                                    If anotherListRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = anotherListRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = anotherListRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = anotherListRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = anotherListRet.SelectSingleNode("./ClassRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                        If anotherListRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = anotherListRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        If anotherListRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = anotherListRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                    End If
                                    If anotherListRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = anotherListRet.SelectSingleNode("./BillableStatus").InnerText
                                    If anotherListRet.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = anotherListRet.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    If anotherListRet.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = anotherListRet.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    Dim DataNodeList As System.Xml.XmlNodeList = anotherListRet.SelectNodes("./DataExtRet")
                                    If DataNodeList IsNot Nothing Then
                                        SetCustomFieldByTableNameQB("Item", DataNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                    End If
                                End With
                                ' The inner With on iii has ended, so .TxnID again refers to the
                                ' charge. A grouped line is therefore linked both to the charge
                                ' and to its group.
                                iii.PARENT_IDKEY = .TxnID
                                ' GroupPARENT_IDKEY takes the group's TxnLineID, which was read
                                ' from the group node before the children were walked. If the
                                ' group has no TxnLineID, its children get the default value.
                                iii.GroupPARENT_IDKEY = ii.TxnLineID
                                iii.SeqNum = k + 1
                                ' Grouped lines are stored only in the group's own list and not in
                                ' the charge's itemLineRetList, so code that reads item lines must
                                ' look in both places.
                                ii.itemLineRetList.Add(iii)
                            Next k
                        End If
                        ' Adding the group here, after its children, means a failure while reading
                        ' a child drops the whole charge rather than leaving a half-filled group.
                        .itemGroupLineRetList.Add(ii)
                    Next ndx
                End If

            End With 'CreditCardCharge
            ' insert in list
            _creditCardChargeList.Add(ob)

        Catch ex As Exception
            ' This log entry carries only the exception message, without the table prefix used by
            ' the query walker. NewError then records the table and the method name.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkCreditCardChargeRet", ex.Message, "")
        End Try
    End Sub
#End Region

    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Progress callback shape: _CountSent is how many child records have been handled so far and
    ''' _CountTotal is how many there are in all.
    ''' </summary>
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Callback shape that reports the name of the child table being worked on.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    ''' <summary>
    ''' Callback with the same count pair as the child version, for top-level records.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Callback shape that carries a free-text status message.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

End Class
