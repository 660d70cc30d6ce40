' Parses bill replies held as XML into Bill objects and appends them to a list supplied by the
' caller. WalkBillQueryRs loads the reply text: the argument, or the shared gResponse when the
' argument is empty. It picks the add, modify or query response element, stores the first one in
' gResponseNode and, unless gStatusCode is negative, hands each BillRet element to WalkBillRet.
' WalkBillRet copies the bill's header fields, then builds its linked transactions, expense lines,
' item lines and item group lines, each group with its own nested item lines, and keys every child
' to the bill's TxnID and a 1-based sequence number. The shared gCancel flag is polled before each
' bill, and both methods log and record failures through glog and NewError instead of throwing.
Option Explicit On

Imports System.Collections.Generic
Imports System.Xml

Partial Public Class Bills
#Region "Constants"

#End Region

#Region "Delegates"
    ''' <summary>
    ''' Handler signatures: the first receives a table name, the second two counts named as records
    ''' sent and records in total, and the third takes no arguments; nothing in this file declares
    ''' an event with them or raises one.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()
#End Region


#Region "Public Methods"


    ''' <summary>
    ''' _billList receives one Bill per parsed BillRet and is only appended to, never cleared, so
    ''' repeated calls with the same list accumulate bills. When both _AddRs and _ModRs are True,
    ''' _AddRs wins and BillAddRs is searched; when both are False the BillQueryRs element is used.
    ''' </summary>
    Public Sub WalkBillQueryRs(_billList As List(Of Bill), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel raised before the call leaves both _billList and gResponseNode untouched.
            If gCancel = True Then Exit Sub
            Dim xmlDoc As New XmlDocument
            Dim xmlList As XmlNodeList
            ' An empty _Response falls back to the shared gResponse, so a caller that already
            ' stored the reply there can pass no text. Malformed XML from either source throws
            ' inside LoadXml and ends in the Catch below with nothing added.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            If _AddRs = True Then
                ' GetElementsByTagName matches by tag name at any depth, so the response element
                ' does not have to be the document root.
                xmlList = xmlDoc.GetElementsByTagName("BillAddRs")
            ElseIf _ModRs = True Then
                xmlList = xmlDoc.GetElementsByTagName("BillModRs")
            Else
                xmlList = xmlDoc.GetElementsByTagName("BillQueryRs")
            End If
            ' With no matching response element nothing is parsed, and gResponseNode keeps
            ' whatever an earlier call left in it.
            If xmlList.Count > 0 Then
                ' Only the first response element is stored; when a reply carries several, the
                ' BillRet search below still reaches all of them because of how that search is
                ' rooted.
                gResponseNode = xmlList.Item(0)
                ' A negative status code skips all parsing, while zero and positive codes both go
                ' on. Convert.ToInt32 throws if gStatusCode cannot be read as an integer, which
                ' lands in the Catch and is recorded as a parse error.
                If Not (Convert.ToInt32(gStatusCode) < 0) Then
                    ' The path begins with //, which XPath evaluates from the document root rather
                    ' than from gResponseNode, so every BillRet element in the loaded document is
                    ' matched, in document order.
                    Dim gResponseList As XmlNodeList = gResponseNode.SelectNodes("//BillRet")
                    Dim iterator1 As Integer
                    ' For an empty result Count is 0, so the loop runs from 0 to -1 and its body
                    ' never executes.
                    For iterator1 = 0 To gResponseList.Count - 1
                        ' Checking gCancel once per bill lets a cancel stop the walk between
                        ' bills; bills already appended to _billList stay there.
                        If gCancel = True Then Exit Sub
                        Dim BillRet As XmlNode = gResponseList.Item(iterator1)
                        ' WalkBillRet catches its own errors, so one malformed bill is logged and
                        ' left out while this loop moves on to the next BillRet.
                        Me.WalkBillRet(BillRet, _billList)
                    Next iterator1

                End If
            End If
        Catch ex As Exception
            ' The error is logged and recorded through NewError but not rethrown, so the caller
            ' gets no exception. _billList may already hold the bills parsed before the failure.
            glog.LogEntry(gError, "Error Parsing Bill Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkBillQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Bill from a BillRet element and appends it to _billList. Each field is copied
    ''' only when its element is present, so a missing element leaves the property at the value New
    ''' Bill gives it. Child collections are filled in this order: linked transactions, expense
    ''' lines, item lines, item group lines. The bill is appended only after all of them finish.
    ''' </summary>
    Public Sub WalkBillRet(ByVal BillRet As XmlNode, _billList As List(Of Bill))
        Try
            ' Checked again here because the method is Public and can be called without going
            ' through WalkBillQueryRs.
            If gCancel = True Then Exit Sub
            ' A Nothing node returns silently without adding anything to _billList.
            If BillRet Is Nothing Then Exit Sub
            ' A fresh Bill per call. Its child lists are appended to below without being created
            ' here, so they have to exist on a new Bill before any Add runs.
            Dim newTable As New Bill
            With newTable
                ' TxnID is read first because every child record below copies it into
                ' PARENT_IDKEY. A BillRet without TxnID gives its children whatever TxnID a new
                ' Bill starts with.
                If BillRet.SelectSingleNode("./TxnID") IsNot Nothing Then
                    .TxnID = BillRet.SelectSingleNode("./TxnID").InnerText
                End If
                ' The bill's creation, modification, transaction and due dates are all passed
                ' through DateTimeFromQBToDB before assignment.
                If BillRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(BillRet.SelectSingleNode("./TimeCreated").InnerText)
                If BillRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(BillRet.SelectSingleNode("./TimeModified").InnerText)
                If BillRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = BillRet.SelectSingleNode("./EditSequence").InnerText
                If BillRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = BillRet.SelectSingleNode("./TxnNumber").InnerText
                ' Reference elements are tested in two steps: first the parent element, then
                ' ListID and FullName each on its own. A reference that holds only one of the two
                ' fills only that property.
                If BillRet.SelectSingleNode("./VendorRef") IsNot Nothing Then
                    If BillRet.SelectSingleNode("./VendorRef/ListID") IsNot Nothing Then .VendorRef_ListID = BillRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    If BillRet.SelectSingleNode("./VendorRef/FullName") IsNot Nothing Then .VendorRef_FullName = BillRet.SelectSingleNode("./VendorRef/FullName").InnerText
                End If
                If BillRet.SelectSingleNode("./APAccountRef") IsNot Nothing Then
                    If BillRet.SelectSingleNode("./APAccountRef/ListID") IsNot Nothing Then .APAccountRef_ListID = BillRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If BillRet.SelectSingleNode("./APAccountRef/FullName") IsNot Nothing Then .APAccountRef_FullName = BillRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                If BillRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(BillRet.SelectSingleNode("./TxnDate").InnerText)
                If BillRet.SelectSingleNode("./DueDate") IsNot Nothing Then .DueDate = DateTimeFromQBToDB(BillRet.SelectSingleNode("./DueDate").InnerText)
                ' AmountDue, and below it ExchangeRate, IsTaxIncluded, IsPaid and OpenAmount, are
                ' assigned straight from the element text with no parsing in this method.
                If BillRet.SelectSingleNode("./AmountDue") IsNot Nothing Then .AmountDue = BillRet.SelectSingleNode("./AmountDue").InnerText
                If BillRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If BillRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = BillRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If BillRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = BillRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If BillRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = BillRet.SelectSingleNode("./ExchangeRate").InnerText
                If BillRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = BillRet.SelectSingleNode("./ExchangeRate").InnerText
                If BillRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = BillRet.SelectSingleNode("./RefNumber").InnerText
                If BillRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If BillRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = BillRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If BillRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = BillRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                If BillRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = BillRet.SelectSingleNode("./Memo").InnerText
                If BillRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = BillRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If BillRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If BillRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = BillRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If BillRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = BillRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If BillRet.SelectSingleNode("./IsPaid") IsNot Nothing Then .IsPaid = BillRet.SelectSingleNode("./IsPaid").InnerText
                ' Every part of the vendor address is optional on its own; Addr1 to Addr5, City,
                ' State, PostalCode, Country and Note map one to one onto VendorAddress_
                ' properties.
                If BillRet.SelectSingleNode("./VendorAddress") IsNot Nothing Then
                    If BillRet.SelectSingleNode("./VendorAddress/Addr1") IsNot Nothing Then .VendorAddress_Addr1 = BillRet.SelectSingleNode("./VendorAddress/Addr1").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/Addr2") IsNot Nothing Then .VendorAddress_Addr2 = BillRet.SelectSingleNode("./VendorAddress/Addr2").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/Addr3") IsNot Nothing Then .VendorAddress_Addr3 = BillRet.SelectSingleNode("./VendorAddress/Addr3").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/Addr4") IsNot Nothing Then .VendorAddress_Addr4 = BillRet.SelectSingleNode("./VendorAddress/Addr4").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/Addr5") IsNot Nothing Then .VendorAddress_Addr5 = BillRet.SelectSingleNode("./VendorAddress/Addr5").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/City") IsNot Nothing Then .VendorAddress_City = BillRet.SelectSingleNode("./VendorAddress/City").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/State") IsNot Nothing Then .VendorAddress_State = BillRet.SelectSingleNode("./VendorAddress/State").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/PostalCode") IsNot Nothing Then .VendorAddress_PostalCode = BillRet.SelectSingleNode("./VendorAddress/PostalCode").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/Country") IsNot Nothing Then .VendorAddress_Country = BillRet.SelectSingleNode("./VendorAddress/Country").InnerText
                    If BillRet.SelectSingleNode("./VendorAddress/Note") IsNot Nothing Then .VendorAddress_Note = BillRet.SelectSingleNode("./VendorAddress/Note").InnerText
                End If
                If BillRet.SelectSingleNode("./OpenAmount") IsNot Nothing Then .OpenAmount = BillRet.SelectSingleNode("./OpenAmount").InnerText
                If BillRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = BillRet.SelectSingleNode("./ExternalGUID").InnerText


                'Sub Loop: LinkedTxnList
                Dim LinkedTxnList As XmlNodeList = BillRet.SelectNodes("./LinkedTxn")
                ' The relative path ./LinkedTxn matches only direct children of this BillRet,
                ' never elements inside its lines.
                If LinkedTxnList IsNot Nothing Then
                    Dim iterator1 As Integer = 0
                    Dim newEntry As LinkedTxn
                    ' For a bill with no LinkedTxn elements Count is 0, the body never runs, and
                    ' linkedTxnList stays as the new Bill created it.
                    For iterator1 = 0 To LinkedTxnList.Count - 1
                        newEntry = New LinkedTxn
                        Dim LinkedTxn As XmlNode = LinkedTxnList.Item(iterator1)
                        With newEntry
                            If LinkedTxn.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = LinkedTxn.SelectSingleNode("./TxnID").InnerText
                            If LinkedTxn.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = LinkedTxn.SelectSingleNode("./TxnType").InnerText
                            ' Unlike the bill's own dates, this TxnDate is copied as raw text
                            ' without passing through DateTimeFromQBToDB.
                            If LinkedTxn.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = LinkedTxn.SelectSingleNode("./TxnDate").InnerText
                            If LinkedTxn.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = LinkedTxn.SelectSingleNode("./RefNumber").InnerText
                            If LinkedTxn.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = LinkedTxn.SelectSingleNode("./LinkType").InnerText
                            If LinkedTxn.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = LinkedTxn.SelectSingleNode("./Amount").InnerText
                        End With
                        'Initialize
                        newEntry.PARENT_IDKEY = newTable.TxnID
                        ' SeqNum is the 1-based position among this bill's LinkedTxn elements, so
                        ' the third one gets 3. Each child kind numbers from 1 on its own.
                        newEntry.SeqNum = iterator1 + 1
                        'add to List
                        newTable.linkedTxnList.Add(newEntry)
                    Next
                End If


                ' ./ExpenseLineRet matches only direct children of the bill.
                Dim ExpenseLineRetList As XmlNodeList = BillRet.SelectNodes("./ExpenseLineRet")
                If ExpenseLineRetList IsNot Nothing Then
                    Dim iterator1 As Integer = 0
                    Dim newEntry As ExpenseLineRet
                    ' A new entry is created on each pass, so no values carry over from the
                    ' previous expense line when an element is missing.
                    For iterator1 = 0 To ExpenseLineRetList.Count - 1
                        newEntry = New ExpenseLineRet
                        Dim ExpenseLineRet As XmlNode = ExpenseLineRetList.Item(iterator1)
                        With newEntry
                            If ExpenseLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ExpenseLineRet.SelectSingleNode("./TxnLineID").InnerText
                            If ExpenseLineRet.SelectSingleNode("./AccountRef") IsNot Nothing Then
                                If ExpenseLineRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = ExpenseLineRet.SelectSingleNode("./AccountRef/ListID").InnerText
                                If ExpenseLineRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = ExpenseLineRet.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If
                            If ExpenseLineRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = ExpenseLineRet.SelectSingleNode("./Amount").InnerText
                            If ExpenseLineRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = ExpenseLineRet.SelectSingleNode("./Memo").InnerText
                            If ExpenseLineRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If ExpenseLineRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ExpenseLineRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If ExpenseLineRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ExpenseLineRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If ExpenseLineRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If ExpenseLineRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ExpenseLineRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                If ExpenseLineRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ExpenseLineRet.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If ExpenseLineRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = ExpenseLineRet.SelectSingleNode("./BillableStatus").InnerText
                            If ExpenseLineRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If ExpenseLineRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = ExpenseLineRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If ExpenseLineRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = ExpenseLineRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                        End With
                        'custom fields
                        Dim ExpenseLineDataExtRetList As XmlNodeList = ExpenseLineRet.SelectNodes("./DataExtRet")
                        ' Custom fields come from the DataExtRet children of this line and are
                        ' spread over CustomField1 to CustomField15 by
                        ' SetCustomFieldByTableNameQB. The table name passed is "Item", the same
                        ' as for item lines and group lines.
                        If ExpenseLineDataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item", ExpenseLineDataExtRetList, newEntry.CustomField1, newEntry.CustomField2, newEntry.CustomField3, newEntry.CustomField4, newEntry.CustomField5, newEntry.CustomField6, newEntry.CustomField7, newEntry.CustomField8, newEntry.CustomField9, newEntry.CustomField10, newEntry.CustomField11, newEntry.CustomField12, newEntry.CustomField13, newEntry.CustomField14, newEntry.CustomField15)

                        'Initialize
                        newEntry.PARENT_IDKEY = newTable.TxnID
                        ' SeqNum comes from the loop index before the TxnLineID filter just below.
                        ' An empty TxnLineID drops the entry, and so does a missing one, because
                        ' VB string comparison treats Nothing as equal to "". With three lines
                        ' where the second lacks a TxnLineID, the list holds SeqNum 1 and 3.
                        newEntry.SeqNum = iterator1 + 1
                        'add to List
                        If newEntry.TxnLineID <> "" Then newTable.expenseLineRetList.Add(newEntry)
                    Next
                End If



                ' Only item lines placed directly under BillRet are taken here. Item lines inside
                ' an ItemGroupLineRet are not direct children and are read by the group loop
                ' further down.
                Dim ItemLineRetList As XmlNodeList = BillRet.SelectNodes("./ItemLineRet")
                If ItemLineRetList IsNot Nothing Then
                    Dim iterator1 As Integer = 0
                    Dim newEntry As ItemLineRet
                    For iterator1 = 0 To ItemLineRetList.Count - 1
                        newEntry = New ItemLineRet
                        Dim ItemLineRet As XmlNode = ItemLineRetList.Item(iterator1)
                        With newEntry
                            ' This field mapping is repeated for grouped item lines in the group
                            ' sub-loop. A field added or renamed here has to change there too, or
                            ' the two kinds of item line stop matching.
                            If ItemLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ItemLineRet.SelectSingleNode("./TxnLineID").InnerText
                            If ItemLineRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = ItemLineRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = ItemLineRet.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If ItemLineRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = ItemLineRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = ItemLineRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            ' InventorySiteRef and InventorySiteLocationRef are stored under the
                            ' shorter InvSiteRef_ and InvSiteLocRef_ property names.
                            If ItemLineRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = ItemLineRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = ItemLineRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If ItemLineRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' SerialNumber, LotNumber, Desc, Quantity and UnitOfMeasure are plain
                            ' text copies, each set only when present.
                            If ItemLineRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = ItemLineRet.SelectSingleNode("./SerialNumber").InnerText
                            If ItemLineRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = ItemLineRet.SelectSingleNode("./LotNumber").InnerText
                            If ItemLineRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = ItemLineRet.SelectSingleNode("./Desc").InnerText
                            If ItemLineRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = ItemLineRet.SelectSingleNode("./Quantity").InnerText
                            If ItemLineRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = ItemLineRet.SelectSingleNode("./UnitOfMeasure").InnerText
                            If ItemLineRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            If ItemLineRet.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = ItemLineRet.SelectSingleNode("./Cost").InnerText
                            If ItemLineRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = ItemLineRet.SelectSingleNode("./Amount").InnerText
                            If ItemLineRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ItemLineRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ItemLineRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If ItemLineRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemLineRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemLineRet.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If ItemLineRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If ItemLineRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = ItemLineRet.SelectSingleNode("./BillableStatus").InnerText
                            ' The LinkToTxnTxnID and LinkToTxnTxnLineID elements fill LinkedTxnID
                            ' and LinkedTxnLineID.
                            If ItemLineRet.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = ItemLineRet.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            If ItemLineRet.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = ItemLineRet.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            'custom fields
                            Dim ItemLineDataExtRetList As XmlNodeList = ItemLineRet.SelectNodes("./DataExtRet")
                            ' Here the custom fields are passed inside the With block, so
                            ' .CustomField1 and the rest refer to newEntry, the same target as in
                            ' the expense-line call.
                            If ItemLineDataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item", ItemLineDataExtRetList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                        End With
                        'Initialize
                        newEntry.PARENT_IDKEY = newTable.TxnID
                        ' Unlike expense lines, item lines are appended without a TxnLineID check,
                        ' so list position and SeqNum agree: the nth direct ItemLineRet sits at
                        ' index n-1 with SeqNum n.
                        newEntry.SeqNum = iterator1 + 1
                        'add to List
                        newTable.itemLineRetList.Add(newEntry)
                    Next
                End If



                ' Group lines are read last; each carries its own header fields plus a nested list
                ' of item lines.
                Dim ItemGroupLineRetList As XmlNodeList = BillRet.SelectNodes("./ItemGroupLineRet")

                If ItemGroupLineRetList IsNot Nothing Then
                    Dim iterator1 As Integer = 0
                    Dim newEntry As ItemGroupLineRet
                    For iterator1 = 0 To ItemGroupLineRetList.Count - 1
                        ' A fresh group entry on each pass. Its own itemLineRetList receives the
                        ' nested lines read below.
                        newEntry = New ItemGroupLineRet
                        Dim ItemGroupLineRet As XmlNode = ItemGroupLineRetList.Item(iterator1)
                        With newEntry
                            If ItemGroupLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ItemGroupLineRet.SelectSingleNode("./TxnLineID").InnerText
                            If ItemGroupLineRet.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If ItemGroupLineRet.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = ItemGroupLineRet.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If ItemGroupLineRet.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = ItemGroupLineRet.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If ItemGroupLineRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = ItemGroupLineRet.SelectSingleNode("./Desc").InnerText
                            If ItemGroupLineRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = ItemGroupLineRet.SelectSingleNode("./Quantity").InnerText
                            If ItemGroupLineRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = ItemGroupLineRet.SelectSingleNode("./UnitOfMeasure").InnerText
                            If ItemGroupLineRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If ItemGroupLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = ItemGroupLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If ItemGroupLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = ItemGroupLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' TotalAmount is copied as sent; nothing here sums the nested item
                            ' lines to check it.
                            If ItemGroupLineRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = ItemGroupLineRet.SelectSingleNode("./TotalAmount").InnerText
                            'custom fields
                            Dim ItemDataExtRetList As XmlNodeList = ItemGroupLineRet.SelectNodes("./DataExtRet")
                            ' ./DataExtRet matches only the group's direct children, so these
                            ' custom fields belong to the group itself and not to its nested
                            ' lines.
                            If ItemDataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item", ItemDataExtRetList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)

                        End With
                        'Initialize
                        newEntry.PARENT_IDKEY = newTable.TxnID
                        ' The group's TxnLineID was filled in the With block above, before the
                        ' sub-loop reads it as the group key for each nested line.
                        newEntry.SeqNum = iterator1 + 1
                        'sub loop
                        Dim subLineItemList As XmlNodeList = ItemGroupLineRet.SelectNodes("./ItemLineRet")
                        ' The nested loop has its own counter, iterator, so the outer iterator1
                        ' that numbers the groups is left undisturbed.
                        If subLineItemList IsNot Nothing Then
                            Dim newSubLine As ItemLineRet
                            Dim iterator As Integer = 0
                            For iterator = 0 To subLineItemList.Count - 1
                                ' Each nested ItemLineRet gets a new object, so fields missing
                                ' from one line do not inherit values from the line before it.
                                Dim ItemLineRet As XmlNode = subLineItemList.Item(iterator)
                                newSubLine = New ItemLineRet
                                With newSubLine
                                    ' This block mirrors the direct item-line mapping field by
                                    ' field, custom fields included.
                                    If ItemLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = ItemLineRet.SelectSingleNode("./TxnLineID").InnerText
                                    If ItemLineRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = ItemLineRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = ItemLineRet.SelectSingleNode("./ItemRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = ItemLineRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = ItemLineRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = ItemLineRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = ItemLineRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = ItemLineRet.SelectSingleNode("./SerialNumber").InnerText
                                    If ItemLineRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = ItemLineRet.SelectSingleNode("./LotNumber").InnerText
                                    If ItemLineRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = ItemLineRet.SelectSingleNode("./Desc").InnerText
                                    If ItemLineRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = ItemLineRet.SelectSingleNode("./Quantity").InnerText
                                    If ItemLineRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = ItemLineRet.SelectSingleNode("./UnitOfMeasure").InnerText
                                    If ItemLineRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = ItemLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = ItemLineRet.SelectSingleNode("./Cost").InnerText
                                    If ItemLineRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = ItemLineRet.SelectSingleNode("./Amount").InnerText
                                    If ItemLineRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ItemLineRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ItemLineRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = ItemLineRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = ItemLineRet.SelectSingleNode("./ClassRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                        If ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        If ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                    End If
                                    If ItemLineRet.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = ItemLineRet.SelectSingleNode("./BillableStatus").InnerText
                                    If ItemLineRet.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = ItemLineRet.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    If ItemLineRet.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = ItemLineRet.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    'custom fields
                                    Dim ItemLineDataExtRetList As XmlNodeList = ItemLineRet.SelectNodes("./DataExtRet")
                                    If ItemLineDataExtRetList IsNot Nothing Then SetCustomFieldByTableNameQB("Item", ItemLineDataExtRetList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                End With


                                ' Nested lines carry two keys: the bill's TxnID, like every other
                                ' child, and GroupPARENT_IDKEY set to the TxnLineID of the group
                                ' that holds them.
                                newSubLine.PARENT_IDKEY = newTable.TxnID
                                newSubLine.GroupPARENT_IDKEY = newEntry.TxnLineID
                                ' SeqNum restarts at 1 in each group. With two groups of three and
                                ' two lines, the nested SeqNums run 1, 2, 3 and then 1, 2, while
                                ' the groups themselves are numbered 1 and 2.
                                newSubLine.SeqNum = iterator + 1
                                ' Nested lines go into the group's own list rather than the
                                ' bill's, so the bill's itemLineRetList holds only direct item
                                ' lines.
                                newEntry.itemLineRetList.Add(newSubLine)
                            Next

                        End If
                        'add group line to List
                        newTable.itemGroupLineRetList.Add(newEntry)
                    Next
                End If
            End With
            ' The bill is appended only here, after every child loop has finished. An exception
            ' anywhere above jumps to the Catch, and the bill is left out entirely rather than
            ' added partly built.
            _billList.Add(newTable)

        Catch ex As Exception
            ' The error is logged with the method name and recorded via NewError, then swallowed,
            ' so the calling loop in WalkBillQueryRs goes on with the next BillRet.
            glog.LogEntry(gError, ex.Message & ". Method: WalkBillRet", gMyName, False)
            NewError(TableNameQB, "WalkBillRet", ex.Message, "")
        End Try
    End Sub


#End Region


End Class
