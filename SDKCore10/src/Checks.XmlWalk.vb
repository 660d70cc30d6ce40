' Turns a check query, add or modify response in XML into Check objects appended to a caller's
' list, with linked transactions, expense lines, item lines and item group lines attached as child
' lists. WalkCheckQueryRs loads the XML from its argument or the shared gResponse and finds the
' response element, which it stores in the shared gResponseNode. When gStatusCode is not negative,
' it hands each CheckRet element to WalkCheckRet one at a time. WalkCheckRet copies a child
' element's text onto a new Check only when that element exists, numbers child lines from 1 with
' the check's TxnID as parent key, and adds the check to the list last. Both methods stop early
' when the shared gCancel flag is set, and they report exceptions through glog and NewError
' instead of rethrowing.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class Checks
    ''' <summary>
    ''' Appends one Check per CheckRet to _checkList and never clears the list, so checks already in
    ''' it stay ahead of the new ones. When both _AddRs and _ModRs are True, _AddRs wins because it
    ''' is tested first; with both False, the CheckQueryRs element is searched for. Nothing is
    ''' returned: results arrive only through _checkList and gResponseNode.
    ''' </summary>
    Private Sub WalkCheckQueryRs(ByVal _checkList As List(Of Check), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' Cancellation is checked before the XML is even parsed, so a cancelled run leaves
            ' both _checkList and gResponseNode untouched.
            If gCancel = True Then
                Exit Sub
            End If

            Dim responseXmlDoc As System.Xml.XmlDocument
            ' A new document is built on every call, so nothing from an earlier response is
            ' carried over; LoadXml throws on text that is not well-formed XML, which lands in the
            ' Catch below with no checks added.
            responseXmlDoc = New System.Xml.XmlDocument

            ' An empty _Response, which is also the default, falls back to the shared gResponse.
            If _Response <> "" Then
                responseXmlDoc.LoadXml(_Response)
            Else
                ' gResponse must already hold the response text when _Response is omitted, because
                ' this line is the only place the fallback is read.
                responseXmlDoc.LoadXml(gResponse)
            End If

            Dim obNodeList As XmlNodeList
            ' Only one response element type is searched per call; a document holding, say, both a
            ' CheckAddRs and a CheckQueryRs yields only the one picked by these flags.
            If _AddRs = True Then
                obNodeList = responseXmlDoc.GetElementsByTagName("CheckAddRs")
            ElseIf _ModRs = True Then
                obNodeList = responseXmlDoc.GetElementsByTagName("CheckModRs")
            Else
                obNodeList = responseXmlDoc.GetElementsByTagName("CheckQueryRs")
            End If
            ' With zero matching elements nothing is parsed, nothing is logged and gResponseNode
            ' keeps whatever value it had before this call.
            If obNodeList.Count > 0 Then
                ' Only the first matching element is kept, in the shared gResponseNode, which
                ' stays set after this method returns.
                gResponseNode = obNodeList.Item(0)

                ' Convert.ToInt32 turns gStatusCode into a number, so a status of 0 or 1 lets
                ' parsing go ahead while -1 skips it; a value that cannot be converted throws and
                ' is handled by the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // makes this XPath search from the document root rather than
                    ' below gResponseNode, so CheckRet elements anywhere in the loaded document
                    ' are collected, in document order.
                    Dim obNodeList1 = gResponseNode.SelectNodes("//CheckRet")
                    Dim rCtr As Integer
                    ' For 0 To Count - 1 runs zero times on an empty list: Count = 0 gives For 0
                    ' To -1.
                    For rCtr = 0 To obNodeList1.Count - 1
                        ' Cancellation is polled before each check, so checks walked before the
                        ' flag was set remain in _checkList.
                        If gCancel = True Then
                            Exit Sub
                        End If

                        'CheckRet Node
                        Dim CheckRet As XmlNode
                        ' Item(rCtr) takes the nodes in document order, so checks are appended to
                        ' _checkList in the order they appear in the response.
                        CheckRet = obNodeList1.Item(rCtr)

                        ' WalkCheckRet catches its own exceptions, so a CheckRet that fails to
                        ' parse is logged and skipped while this loop goes on with the next one.
                        WalkCheckRet(CheckRet, _checkList)
                    Next rCtr
                End If
            End If
        Catch ex As Exception
            ' This Catch is reached by failures in this method, such as malformed XML or a status
            ' code that cannot be converted, but not by failures inside WalkCheckRet, which are
            ' handled there.
            glog.LogEntry(gError, "Error Parsing Check Table." & ex.Message, gMyName, False)
            ' NewError receives this method's name, which separates this error record from the one
            ' WalkCheckRet writes.
            NewError(TableNameQB, "WalkCheckQueryRs", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Check from a CheckRet node and adds it to _checkList only after every section has
    ''' been read, so any exception along the way leaves the check out instead of adding a partly
    ''' filled one. Child elements are found by ./ paths, which match direct children of the given
    ''' node only.
    ''' </summary>
    Private Sub WalkCheckRet(ByVal CheckRet As XmlNode, ByVal _checkList As List(Of Check))
        Try
            If gCancel = True Then
                Exit Sub
            End If

            ' A Nothing node adds nothing to the list and records no error.
            If CheckRet Is Nothing Then Exit Sub

            ' Members whose element is absent keep whatever value a new Check starts with; no
            ' member is cleared or given a default here.
            Dim objCheck As New Check
            With objCheck

                'TxnID
                If CheckRet.SelectSingleNode("./TxnID") Is Nothing = False Then
                    ' TxnID is read first because every child line below copies objCheck.TxnID
                    ' into its PARENT_IDKEY; moving this read after the child loops would give
                    ' them the unset value.
                    .TxnID = CheckRet.SelectSingleNode("./TxnID").InnerText
                End If

                'TimeCreated
                If CheckRet.SelectSingleNode("./TimeCreated") Is Nothing = False Then
                    ' The check's TimeCreated, TimeModified and TxnDate all pass through DateTimeFromQBToDB
                    ' before they are stored.
                    .TimeCreated = DateTimeFromQBToDB(CheckRet.SelectSingleNode("./TimeCreated").InnerText)
                End If

                'TimeModified
                If CheckRet.SelectSingleNode("./TimeModified") Is Nothing = False Then
                    .TimeModified = DateTimeFromQBToDB(CheckRet.SelectSingleNode("./TimeModified").InnerText)
                End If

                'EditSequence
                If CheckRet.SelectSingleNode("./EditSequence") Is Nothing = False Then
                    ' Each field is looked up twice, once for the presence test and once to read
                    ' it, so the two paths must be edited together or the read can hit Nothing and
                    ' throw.
                    .EditSequence = CheckRet.SelectSingleNode("./EditSequence").InnerText
                End If

                'TxnNumber
                If CheckRet.SelectSingleNode("./TxnNumber") Is Nothing = False Then
                    ' The text is assigned as it stands. If TxnNumber is not a String member,
                    ' Option Strict Off converts the text at run time, and a value that cannot be
                    ' converted throws into the Catch, dropping the whole check.
                    .TxnNumber = CheckRet.SelectSingleNode("./TxnNumber").InnerText
                End If

                'AccountRef
                If CheckRet.SelectSingleNode("./AccountRef") Is Nothing = False Then

                    'AccountRef ListID
                    If CheckRet.SelectSingleNode("./AccountRef/ListID") Is Nothing = False Then
                        ' The inner ListID and FullName tests are independent, so a reference
                        ' carrying only one of them fills only that member; the outer AccountRef
                        ' test merely skips both lookups when the reference is missing.
                        .AccountRef_ListID = CheckRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    End If

                    'AccountRef FullName
                    If CheckRet.SelectSingleNode("./AccountRef/FullName") Is Nothing = False Then
                        .AccountRef_FullName = CheckRet.SelectSingleNode("./AccountRef/FullName").InnerText
                    End If
                End If

                'PayeeEntityRef

                If CheckRet.SelectSingleNode("./PayeeEntityRef") Is Nothing = False Then

                    'PayeeEntityRef ListID
                    If CheckRet.SelectSingleNode("./PayeeEntityRef/ListID") Is Nothing = False Then
                        ' The payee reference follows the same pattern as AccountRef: either part
                        ' may be filled alone.
                        .PayeeEntityRef_ListID = CheckRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    End If

                    'PayeeEntityRef FullName
                    If CheckRet.SelectSingleNode("./PayeeEntityRef/FullName") Is Nothing = False Then
                        .PayeeEntityRef_FullName = CheckRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                    End If
                End If

                'RefNumber
                If CheckRet.SelectSingleNode("./RefNumber") Is Nothing = False Then
                    ' RefNumber is copied as InnerText with no trimming, so any whitespace inside
                    ' the element is kept.
                    .RefNumber = CheckRet.SelectSingleNode("./RefNumber").InnerText
                End If

                'TxnDate
                If CheckRet.SelectSingleNode("./TxnDate") Is Nothing = False Then
                    .TxnDate = DateTimeFromQBToDB(CheckRet.SelectSingleNode("./TxnDate").InnerText)
                End If

                'Amount
                If CheckRet.SelectSingleNode("./Amount") Is Nothing = False Then
                    ' Amount is taken as raw text; if the member is numeric, an empty or
                    ' non-numeric element throws during the implicit conversion, since there is no
                    ' fallback value.
                    .Amount = CheckRet.SelectSingleNode("./Amount").InnerText
                End If

                'CurrencyRef

                If CheckRet.SelectSingleNode("./CurrencyRef") Is Nothing = False Then

                    'CurrencyRef ListID
                    If CheckRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing = False Then
                        ' The currency reference parts are read only when CurrencyRef itself is
                        ' present, and ListID and FullName are filled independently.
                        .CurrencyRef_ListID = CheckRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If

                    'CurrencyRef FullName
                    If CheckRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing = False Then
                        .CurrencyRef_FullName = CheckRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If

                'ExchangeRate
                If CheckRet.SelectSingleNode("./ExchangeRate") Is Nothing = False Then
                    ' ExchangeRate and AmountInHomeCurrency are stored as given and are not
                    ' computed from Amount here; a response without them leaves both members at
                    ' their starting values.
                    .ExchangeRate = CheckRet.SelectSingleNode("./ExchangeRate").InnerText
                End If

                'AmountInHomeCurrency
                If CheckRet.SelectSingleNode("./AmountInHomeCurrency") Is Nothing = False Then
                    .AmountInHomeCurrency = CheckRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                End If

                'Memo
                If CheckRet.SelectSingleNode("./Memo") Is Nothing = False Then
                    ' InnerText returns the full text content, so any line breaks inside the memo
                    ' element are kept in Memo.
                    .Memo = CheckRet.SelectSingleNode("./Memo").InnerText
                End If

                'Address
                If CheckRet.SelectSingleNode("./Address") Is Nothing = False Then
                    ' Each address part is tested on its own under the Address element; for
                    ' example, an address with only Addr1 and City fills just those two members.
                    If CheckRet.SelectSingleNode("./Address/Addr1") Is Nothing = False Then
                        .Address_Addr1 = CheckRet.SelectSingleNode("./Address/Addr1").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/Addr2") Is Nothing = False Then
                        .Address_Addr2 = CheckRet.SelectSingleNode("./Address/Addr2").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/Addr3") Is Nothing = False Then
                        .Address_Addr3 = CheckRet.SelectSingleNode("./Address/Addr3").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/Addr4") Is Nothing = False Then
                        .Address_Addr4 = CheckRet.SelectSingleNode("./Address/Addr4").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/Addr5") Is Nothing = False Then
                        .Address_Addr5 = CheckRet.SelectSingleNode("./Address/Addr5").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/City") Is Nothing = False Then
                        .Address_City = CheckRet.SelectSingleNode("./Address/City").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/State") Is Nothing = False Then
                        .Address_State = CheckRet.SelectSingleNode("./Address/State").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/PostalCode") Is Nothing = False Then
                        .Address_PostalCode = CheckRet.SelectSingleNode("./Address/PostalCode").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/Country") Is Nothing = False Then
                        .Address_Country = CheckRet.SelectSingleNode("./Address/Country").InnerText
                    End If
                    If CheckRet.SelectSingleNode("./Address/Note") Is Nothing = False Then
                        ' Note is the last address part read; other Address children not named in
                        ' this block are ignored.
                        .Address_Note = CheckRet.SelectSingleNode("./Address/Note").InnerText
                    End If
                End If

                'IsToBePrinted
                If CheckRet.SelectSingleNode("./IsToBePrinted") Is Nothing = False Then
                    ' IsToBePrinted and IsTaxIncluded arrive as element text; if the members are
                    ' Boolean, the conversion happens implicitly under Option Strict Off, and text
                    ' it cannot convert throws into the Catch.
                    .IsToBePrinted = CheckRet.SelectSingleNode("./IsToBePrinted").InnerText
                End If

                'IsTaxIncluded
                If CheckRet.SelectSingleNode("./IsTaxIncluded") Is Nothing = False Then
                    .IsTaxIncluded = CheckRet.SelectSingleNode("./IsTaxIncluded").InnerText
                End If

                'SalesTaxCodeRef
                If CheckRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing = False Then

                    'SalesTaxCodeRef ListID
                    If CheckRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing = False Then
                        ' This check-level sales tax code reference is separate from the per-line
                        ' ones read later, and both are kept.
                        .SalesTaxCodeRef_ListID = CheckRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    End If

                    'SalesTaxCodeRef FullName
                    If CheckRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing = False Then
                        .SalesTaxCodeRef_FullName = CheckRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    End If
                End If

                'ExternalGUID
                If CheckRet.SelectSingleNode("./ExternalGUID") Is Nothing = False Then
                    ' ExternalGUID is stored as text, with no format check.
                    .ExternalGUID = CheckRet.SelectSingleNode("./ExternalGUID").InnerText
                End If

                'LinkedTxn
                Dim LinkedTxnNodeList As XmlNodeList = CheckRet.SelectNodes("./LinkedTxn")
                ' The Is Nothing guard only covers a missing list object; an empty list simply
                ' skips the loop and leaves linkedTxnList unchanged.
                If LinkedTxnNodeList Is Nothing = False Then
                    ' This first instance is replaced at the top of each pass and is never added
                    ' itself.
                    Dim LinkedTxn As New LinkedTxn
                    Dim x = 0
                    For x = 0 To LinkedTxnNodeList.Count - 1
                        ' A fresh object per element is required. Reusing one instance would add
                        ' the same reference repeatedly, so every entry would end up holding the
                        ' last element's values.
                        LinkedTxn = New LinkedTxn
                        'LinkedTxn Node
                        Dim LinkedTxnNode As XmlNode
                        ' Items come back in document order, which makes SeqNum match each
                        ' element's position.
                        LinkedTxnNode = LinkedTxnNodeList.Item(x)
                        With LinkedTxn

                            'LinkedTxn TxnID
                            If LinkedTxnNode.SelectSingleNode("./TxnID") Is Nothing = False Then
                                ' These lookups are relative to the LinkedTxn element, so this
                                ' TxnID is the linked transaction's ID, not the check's.
                                .TxnID = LinkedTxnNode.SelectSingleNode("./TxnID").InnerText
                            End If

                            'LinkedTxn TxnType
                            If LinkedTxnNode.SelectSingleNode("./TxnType") Is Nothing = False Then
                                .TxnType = LinkedTxnNode.SelectSingleNode("./TxnType").InnerText
                            End If

                            'LinkedTxn TxnDate
                            If LinkedTxnNode.SelectSingleNode("./TxnDate") Is Nothing = False Then
                                ' Unlike the check's own TxnDate, this TxnDate is stored as the
                                ' raw element text without passing through DateTimeFromQBToDB.
                                .TxnDate = LinkedTxnNode.SelectSingleNode("./TxnDate").InnerText
                            End If

                            'LinkedTxn RefNumber
                            If LinkedTxnNode.SelectSingleNode("./RefNumber") Is Nothing = False Then
                                .RefNumber = LinkedTxnNode.SelectSingleNode("./RefNumber").InnerText
                            End If

                            'LinkedTxn LinkType
                            If LinkedTxnNode.SelectSingleNode("./LinkType") Is Nothing = False Then
                                ' LinkType is optional; when it is absent, the member keeps its
                                ' starting value.
                                .LinkType = LinkedTxnNode.SelectSingleNode("./LinkType").InnerText
                            End If

                            'LinkedTxn Amount
                            If LinkedTxnNode.SelectSingleNode("./Amount") Is Nothing = False Then
                                ' The linked amount is kept as given and is not compared with the
                                ' check's own Amount.
                                .Amount = LinkedTxnNode.SelectSingleNode("./Amount").InnerText
                            End If

                        End With
                        ' PARENT_IDKEY ties each linked transaction to the check by its TxnID,
                        ' which is why TxnID is read at the top; a CheckRet without a TxnID gives
                        ' its children the Check's unset TxnID.
                        LinkedTxn.PARENT_IDKEY = objCheck.TxnID
                        ' SeqNum is 1-based and follows element order: three LinkedTxn elements
                        ' get 1, 2 and 3, from x = 0, 1 and 2.
                        LinkedTxn.SeqNum = x + 1
                        objCheck.linkedTxnList.Add(LinkedTxn)
                    Next
                End If

                'ExpenseLineRet
                Dim ExpenseLineRetNodeList As XmlNodeList = CheckRet.SelectNodes("./ExpenseLineRet")
                ' Expense lines are collected like linked transactions: one new ExpenseLineRet per
                ' element, in document order, appended to expenseLineRetList.
                If ExpenseLineRetNodeList Is Nothing = False Then
                    Dim x = 0
                    Dim ExpenseLineRet As New ExpenseLineRet
                    For x = 0 To ExpenseLineRetNodeList.Count - 1
                        ' A new instance per element keeps the entries in expenseLineRetList
                        ' distinct objects.
                        ExpenseLineRet = New ExpenseLineRet
                        'CheckExpenseLine Node
                        Dim CheckExpenseLineRetNode As XmlNode
                        CheckExpenseLineRetNode = ExpenseLineRetNodeList.Item(x)

                        With ExpenseLineRet

                            'ExpenseLineRet TxnLineID
                            If CheckExpenseLineRetNode.SelectSingleNode("./TxnLineID") Is Nothing = False Then
                                ' TxnLineID identifies the expense line itself; unlike the item
                                ' group's TxnLineID, it is not copied onto any child.
                                .TxnLineID = CheckExpenseLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            End If

                            'AccountRef
                            If CheckExpenseLineRetNode.SelectSingleNode("./AccountRef") Is Nothing = False Then

                                'AccountRef ListID
                                If CheckExpenseLineRetNode.SelectSingleNode("./AccountRef/ListID") Is Nothing = False Then
                                    .AccountRef_ListID = CheckExpenseLineRetNode.SelectSingleNode("./AccountRef/ListID").InnerText
                                End If

                                'AccountRef FullName
                                If CheckExpenseLineRetNode.SelectSingleNode("./AccountRef/FullName") Is Nothing = False Then
                                    .AccountRef_FullName = CheckExpenseLineRetNode.SelectSingleNode("./AccountRef/FullName").InnerText
                                End If
                            End If

                            'ExpenseLineRet Amount
                            If CheckExpenseLineRetNode.SelectSingleNode("./Amount") Is Nothing = False Then
                                ' Each line's Amount is stored on its own; no total across lines
                                ' is compared with the check's Amount.
                                .Amount = CheckExpenseLineRetNode.SelectSingleNode("./Amount").InnerText
                            End If

                            'ExpenseLineRet Memo
                            If CheckExpenseLineRetNode.SelectSingleNode("./Memo") Is Nothing = False Then
                                .Memo = CheckExpenseLineRetNode.SelectSingleNode("./Memo").InnerText
                            End If

                            'CustomerRef
                            If CheckExpenseLineRetNode.SelectSingleNode("./CustomerRef") Is Nothing = False Then

                                'CustomerRef ListID
                                If CheckExpenseLineRetNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing = False Then
                                    .CustomerRef_ListID = CheckExpenseLineRetNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If

                                'CustomerRef FullName
                                If CheckExpenseLineRetNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing = False Then
                                    .CustomerRef_FullName = CheckExpenseLineRetNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If

                            'ClassRef
                            If CheckExpenseLineRetNode.SelectSingleNode("./ClassRef") Is Nothing = False Then

                                'ClassRef ListID
                                If CheckExpenseLineRetNode.SelectSingleNode("./ClassRef/ListID") Is Nothing = False Then
                                    .ClassRef_ListID = CheckExpenseLineRetNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If

                                'ClassRef FullName
                                If CheckExpenseLineRetNode.SelectSingleNode("./ClassRef/FullName") Is Nothing = False Then
                                    .ClassRef_FullName = CheckExpenseLineRetNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If

                            'SalesTaxCodeRef
                            If CheckExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing = False Then

                                'SalesTaxCodeRef ListID
                                If CheckExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing = False Then
                                    .SalesTaxCodeRef_ListID = CheckExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If

                                'SalesTaxCodeRef FullName
                                If CheckExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing = False Then
                                    .SalesTaxCodeRef_FullName = CheckExpenseLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If

                            'BillableStatus
                            If CheckExpenseLineRetNode.SelectSingleNode("./BillableStatus") Is Nothing = False Then
                                ' BillableStatus is copied as text, and its values are not checked
                                ' here.
                                .BillableStatus = CheckExpenseLineRetNode.SelectSingleNode("./BillableStatus").InnerText
                            End If

                            'SalesRepRef
                            If CheckExpenseLineRetNode.SelectSingleNode("./SalesRepRef") Is Nothing = False Then

                                'SalesRepRef ListID
                                If CheckExpenseLineRetNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing = False Then
                                    .SalesRepRef_ListID = CheckExpenseLineRetNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                End If

                                'SalesRepRef FullName
                                If CheckExpenseLineRetNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing = False Then
                                    .SalesRepRef_FullName = CheckExpenseLineRetNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                End If
                            End If
                            'Data Ext
                            Dim CheckDataExtList As XmlNodeList = CheckExpenseLineRetNode.SelectNodes("./DataExtRet")
                            If CheckDataExtList Is Nothing = False Then
                                ' The DataExtRet children of this line are handed over together
                                ' with the line's fifteen CustomField members under the table name
                                ' Item; how they are matched to those members is decided inside
                                ' SetCustomFieldByTableNameQB.
                                SetCustomFieldByTableNameQB("Item", CheckDataExtList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If

                        End With
                        ' Expense lines carry only the check's TxnID as parent key; they are never
                        ' nested in a group here.
                        ExpenseLineRet.PARENT_IDKEY = objCheck.TxnID
                        ' Numbering restarts at 1 for expense lines, independent of the linked
                        ' transaction numbering, so two linked transactions and two expense lines
                        ' both use SeqNum 1 and 2.
                        ExpenseLineRet.SeqNum = x + 1
                        objCheck.expenseLineRetList.Add(ExpenseLineRet)
                    Next
                End If


                'ItemLineRet
                Dim ItemLineRetNodeList As XmlNodeList = CheckRet.SelectNodes("./ItemLineRet")
                ' ./ItemLineRet matches only ItemLineRet elements directly under CheckRet. Item
                ' lines inside an ItemGroupLineRet are picked up later and stored under their
                ' group, so they are not counted twice.
                If ItemLineRetNodeList Is Nothing = False Then
                    Dim x = 0
                    Dim ItemLineRet As New ItemLineRet
                    For x = 0 To ItemLineRetNodeList.Count - 1
                        ' A new ItemLineRet for every element keeps the entries in itemLineRetList
                        ' distinct.
                        ItemLineRet = New ItemLineRet
                        'ItemLineRet Node
                        Dim CheckItemLineRetNode As XmlNode
                        CheckItemLineRetNode = ItemLineRetNodeList.Item(x)

                        With ItemLineRet

                            'ItemLineRet TxnLineID
                            If CheckItemLineRetNode.SelectSingleNode("./TxnLineID") Is Nothing = False Then
                                .TxnLineID = CheckItemLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            End If

                            'ItemRef
                            If CheckItemLineRetNode.SelectSingleNode("./ItemRef") Is Nothing = False Then

                                'ItemRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./ItemRef/ListID") Is Nothing = False Then
                                    .ItemRef_ListID = CheckItemLineRetNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                End If

                                'ItemRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./ItemRef/FullName") Is Nothing = False Then
                                    .ItemRef_FullName = CheckItemLineRetNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                            End If

                            'SalesRepRef
                            If CheckItemLineRetNode.SelectSingleNode("./SalesRepRef") Is Nothing = False Then

                                'SalesRepRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing = False Then
                                    .SalesRepRef_ListID = CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                End If

                                'SalesRepRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing = False Then
                                    .SalesRepRef_FullName = CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                End If
                            End If

                            'InventorySiteRef
                            If CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef") Is Nothing = False Then

                                'InventorySiteRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing = False Then
                                    ' The InventorySiteRef element is stored in the InvSiteRef_
                                    ' members; the element and member names differ, so a search by
                                    ' one name will not find the other.
                                    .InvSiteRef_ListID = CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                End If

                                'InventorySiteRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing = False Then
                                    .InvSiteRef_FullName = CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                End If
                            End If

                            'InventorySiteLocationRef
                            If CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing = False Then

                                'InventorySiteLocationRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing = False Then
                                    ' InventorySiteLocationRef likewise maps to the InvSiteLocRef_
                                    ' members.
                                    .InvSiteLocRef_ListID = CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                End If

                                'InventorySiteLocationRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing = False Then
                                    .InvSiteLocRef_FullName = CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                            End If

                            'SerialNumber
                            If CheckItemLineRetNode.SelectSingleNode("./SerialNumber") Is Nothing = False Then
                                ' SerialNumber and LotNumber are read independently, so an item
                                ' line may carry either, both or neither.
                                .SerialNumber = CheckItemLineRetNode.SelectSingleNode("./SerialNumber").InnerText
                            End If

                            'LotNumber
                            If CheckItemLineRetNode.SelectSingleNode("./LotNumber") Is Nothing = False Then
                                .LotNumber = CheckItemLineRetNode.SelectSingleNode("./LotNumber").InnerText
                            End If

                            'ItemLineRet Desc
                            If CheckItemLineRetNode.SelectSingleNode("./Desc") Is Nothing = False Then
                                .Desc = CheckItemLineRetNode.SelectSingleNode("./Desc").InnerText
                            End If

                            'ItemLineRet Quantity
                            If CheckItemLineRetNode.SelectSingleNode("./Quantity") Is Nothing = False Then
                                .Quantity = CheckItemLineRetNode.SelectSingleNode("./Quantity").InnerText
                            End If

                            'UnitOfMeasure
                            If CheckItemLineRetNode.SelectSingleNode("./UnitOfMeasure") Is Nothing = False Then
                                ' UnitOfMeasure is plain text, while OverrideUOMSetRef below is a
                                ' reference with separate ListID and FullName parts.
                                .UnitOfMeasure = CheckItemLineRetNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If

                            'OverrideUOMSetRef
                            If CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing = False Then

                                'OverrideUOMSetRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing = False Then
                                    .OverrideUOMSetRef_ListID = CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                End If

                                'OverrideUOMSetRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing = False Then
                                    .OverrideUOMSetRef_FullName = CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                            End If

                            'Cost
                            If CheckItemLineRetNode.SelectSingleNode("./Cost") Is Nothing = False Then
                                .Cost = CheckItemLineRetNode.SelectSingleNode("./Cost").InnerText
                            End If

                            'ItemLineRet Amount
                            If CheckItemLineRetNode.SelectSingleNode("./Amount") Is Nothing = False Then
                                ' Quantity, Cost and Amount are each read as given, and Amount is
                                ' not recomputed from Quantity times Cost; a response with
                                ' Quantity 2, Cost 5 and Amount 9 is stored as 2, 5 and 9.
                                .Amount = CheckItemLineRetNode.SelectSingleNode("./Amount").InnerText
                            End If

                            'CustomerRef
                            If CheckItemLineRetNode.SelectSingleNode("./CustomerRef") Is Nothing = False Then

                                'CustomerRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing = False Then
                                    .CustomerRef_ListID = CheckItemLineRetNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If

                                'CustomerRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing = False Then
                                    .CustomerRef_FullName = CheckItemLineRetNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If

                            'ClassRef
                            If CheckItemLineRetNode.SelectSingleNode("./ClassRef") Is Nothing = False Then

                                'ClassRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./ClassRef/ListID") Is Nothing = False Then
                                    .ClassRef_ListID = CheckItemLineRetNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If

                                'ClassRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./ClassRef/FullName") Is Nothing = False Then
                                    .ClassRef_FullName = CheckItemLineRetNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If

                            'SalesTaxCodeRef
                            If CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing = False Then

                                'SalesTaxCodeRef ListID
                                If CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing = False Then
                                    .SalesTaxCodeRef_ListID = CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If

                                'SalesTaxCodeRef FullName
                                If CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing = False Then
                                    .SalesTaxCodeRef_FullName = CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If

                            'BillableStatus
                            If CheckItemLineRetNode.SelectSingleNode("./BillableStatus") Is Nothing = False Then
                                .BillableStatus = CheckItemLineRetNode.SelectSingleNode("./BillableStatus").InnerText
                            End If

                            'LinkedTxnID
                            If CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID") Is Nothing = False Then
                                ' The LinkToTxnTxnID element is stored in LinkedTxnID, and
                                ' LinkToTxnTxnLineID in LinkedTxnLineID. These are single values
                                ' on the line, separate from the check-level linkedTxnList built
                                ' above.
                                .LinkedTxnID = CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            End If

                            'LinkToTxnTxnLineID
                            If CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID") Is Nothing = False Then
                                .LinkedTxnLineID = CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            End If

                            'Data Ext
                            Dim CheckDataExtList As XmlNodeList = CheckItemLineRetNode.SelectNodes("./DataExtRet")
                            If CheckDataExtList Is Nothing = False Then
                                ' Custom fields are handled the same way as for expense lines,
                                ' using only this item line's own DataExtRet children.
                                SetCustomFieldByTableNameQB("Item", CheckDataExtList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If

                        End With
                        ' Top-level item lines leave GroupPARENT_IDKEY at its starting value; only
                        ' lines inside a group set it, further down.
                        ItemLineRet.PARENT_IDKEY = objCheck.TxnID
                        ItemLineRet.SeqNum = x + 1
                        objCheck.itemLineRetList.Add(ItemLineRet)
                    Next
                End If

                'ItemGroupLineRet
                Dim ItemGroupLineRetNodeList As XmlNodeList = CheckRet.SelectNodes("./ItemGroupLineRet")
                ' Each group is read in two stages, its own fields first and then its nested item
                ' lines, and the group is appended to the check only after both.
                If ItemGroupLineRetNodeList Is Nothing = False Then
                    Dim x = 0
                    Dim ItemGroupLineRet As New ItemGroupLineRet
                    For x = 0 To ItemGroupLineRetNodeList.Count - 1
                        ' A new group object per element keeps each group's nested itemLineRetList
                        ' separate from the others.
                        ItemGroupLineRet = New ItemGroupLineRet
                        'ItemGroupLineRet Node
                        Dim CheckItemGroupLineRetNode As XmlNode
                        CheckItemGroupLineRetNode = ItemGroupLineRetNodeList.Item(x)

                        With ItemGroupLineRet

                            'ItemGroupLineRet TxnLineID
                            If CheckItemGroupLineRetNode.SelectSingleNode("./TxnLineID") Is Nothing = False Then
                                ' The group's TxnLineID must be read before the nested loop,
                                ' because each nested item line copies it into GroupPARENT_IDKEY.
                                .TxnLineID = CheckItemGroupLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                            End If

                            'ItemGroupRef
                            If CheckItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef") Is Nothing = False Then

                                'ItemGroupRef ListID
                                If CheckItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing = False Then
                                    .ItemGroupRef_ListID = CheckItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                End If

                                'ItemGroupRef FullName
                                If CheckItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing = False Then
                                    .ItemGroupRef_FullName = CheckItemGroupLineRetNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                            End If

                            'ItemGroupLineRet Desc
                            If CheckItemGroupLineRetNode.SelectSingleNode("./Desc") Is Nothing = False Then
                                .Desc = CheckItemGroupLineRetNode.SelectSingleNode("./Desc").InnerText
                            End If

                            'ItemGroupLineRet Quantity
                            If CheckItemGroupLineRetNode.SelectSingleNode("./Quantity") Is Nothing = False Then
                                .Quantity = CheckItemGroupLineRetNode.SelectSingleNode("./Quantity").InnerText
                            End If

                            'UnitOfMeasure
                            If CheckItemGroupLineRetNode.SelectSingleNode("./UnitOfMeasure") Is Nothing = False Then
                                .UnitOfMeasure = CheckItemGroupLineRetNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If

                            'OverrideUOMSetRef
                            If CheckItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing = False Then

                                'OverrideUOMSetRef ListID
                                If CheckItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing = False Then
                                    .OverrideUOMSetRef_ListID = CheckItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                End If

                                'OverrideUOMSetRef FullName
                                If CheckItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing = False Then
                                    .OverrideUOMSetRef_FullName = CheckItemGroupLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                            End If

                            'TotalAmount
                            If CheckItemGroupLineRetNode.SelectSingleNode("./TotalAmount") Is Nothing = False Then
                                ' TotalAmount is stored as given and is not summed from the nested
                                ' item lines' amounts.
                                .TotalAmount = CheckItemGroupLineRetNode.SelectSingleNode("./TotalAmount").InnerText
                            End If

                            'Data Ext
                            Dim CheckDataExtList As XmlNodeList = CheckItemGroupLineRetNode.SelectNodes("./DataExtRet")
                            If CheckDataExtList Is Nothing = False Then
                                ' Group custom fields come from DataExtRet directly under the
                                ' group element; those under nested item lines are read separately
                                ' for each line.
                                SetCustomFieldByTableNameQB("Item", CheckDataExtList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' The group shares the check's TxnID as parent key and is numbered among
                        ' groups only, so the second ItemGroupLineRet gets SeqNum 2 however many
                        ' item lines came before it.
                        ItemGroupLineRet.PARENT_IDKEY = objCheck.TxnID
                        ItemGroupLineRet.SeqNum = x + 1
                        'ItemLineRet
                        Dim ItemLineRetNodeList1 As XmlNodeList = CheckItemGroupLineRetNode.SelectNodes("./ItemLineRet")
                        ' ./ItemLineRet is evaluated from the group element, so only this group's
                        ' own lines are collected.
                        If ItemLineRetNodeList1 Is Nothing = False Then
                            ' As in the other loops, the instance declared here is replaced before
                            ' each use.
                            Dim ItemLineRet As New ItemLineRet
                            Dim y = 0
                            For y = 0 To ItemLineRetNodeList1.Count - 1
                                'ItemLineRet Node
                                Dim CheckItemLineRetNode As XmlNode
                                CheckItemLineRetNode = ItemLineRetNodeList1.Item(y)

                                ' A new ItemLineRet for every nested element keeps the entries in
                                ' the group's itemLineRetList distinct.
                                ItemLineRet = New ItemLineRet

                                With ItemLineRet

                                    'ItemLineRet TxnLineID
                                    If CheckItemLineRetNode.SelectSingleNode("./TxnLineID") Is Nothing = False Then
                                        ' The nested item line fields are read exactly as for
                                        ' top-level item lines above, so a change to one block
                                        ' needs the same change in the other.
                                        .TxnLineID = CheckItemLineRetNode.SelectSingleNode("./TxnLineID").InnerText
                                    End If

                                    'ItemRef
                                    If CheckItemLineRetNode.SelectSingleNode("./ItemRef") Is Nothing = False Then

                                        'ItemRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./ItemRef/ListID") Is Nothing = False Then
                                            .ItemRef_ListID = CheckItemLineRetNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                        End If

                                        'ItemRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./ItemRef/FullName") Is Nothing = False Then
                                            .ItemRef_FullName = CheckItemLineRetNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                    End If

                                    'SalesRepRef
                                    If CheckItemLineRetNode.SelectSingleNode("./SalesRepRef") Is Nothing = False Then

                                        'SalesRepRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing = False Then
                                            .SalesRepRef_ListID = CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        End If

                                        'SalesRepRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing = False Then
                                            .SalesRepRef_FullName = CheckItemLineRetNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                        End If
                                    End If

                                    'InventorySiteRef
                                    If CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef") Is Nothing = False Then

                                        'InventorySiteRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing = False Then
                                            .InvSiteRef_ListID = CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        End If

                                        'InventorySiteRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing = False Then
                                            .InvSiteRef_FullName = CheckItemLineRetNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                    End If

                                    'InventorySiteLocationRef
                                    If CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing = False Then

                                        'InventorySiteLocationRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing = False Then
                                            .InvSiteLocRef_ListID = CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        End If

                                        'InventorySiteLocationRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing = False Then
                                            .InvSiteLocRef_FullName = CheckItemLineRetNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                    End If

                                    'SerialNumber
                                    If CheckItemLineRetNode.SelectSingleNode("./SerialNumber") Is Nothing = False Then
                                        .SerialNumber = CheckItemLineRetNode.SelectSingleNode("./SerialNumber").InnerText
                                    End If

                                    'LotNumber
                                    If CheckItemLineRetNode.SelectSingleNode("./LotNumber") Is Nothing = False Then
                                        .LotNumber = CheckItemLineRetNode.SelectSingleNode("./LotNumber").InnerText
                                    End If

                                    'ItemLineRet Desc
                                    If CheckItemLineRetNode.SelectSingleNode("./Desc") Is Nothing = False Then
                                        .Desc = CheckItemLineRetNode.SelectSingleNode("./Desc").InnerText
                                    End If

                                    'ItemLineRet Quantity
                                    If CheckItemLineRetNode.SelectSingleNode("./Quantity") Is Nothing = False Then
                                        .Quantity = CheckItemLineRetNode.SelectSingleNode("./Quantity").InnerText
                                    End If

                                    'UnitOfMeasure
                                    If CheckItemLineRetNode.SelectSingleNode("./UnitOfMeasure") Is Nothing = False Then
                                        .UnitOfMeasure = CheckItemLineRetNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                    End If

                                    'OverrideUOMSetRef
                                    If CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef") Is Nothing = False Then

                                        'OverrideUOMSetRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing = False Then
                                            .OverrideUOMSetRef_ListID = CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                        End If

                                        'OverrideUOMSetRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing = False Then
                                            .OverrideUOMSetRef_FullName = CheckItemLineRetNode.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                        End If
                                    End If

                                    'Cost
                                    If CheckItemLineRetNode.SelectSingleNode("./Cost") Is Nothing = False Then
                                        .Cost = CheckItemLineRetNode.SelectSingleNode("./Cost").InnerText
                                    End If

                                    'ItemLineRet Amount
                                    If CheckItemLineRetNode.SelectSingleNode("./Amount") Is Nothing = False Then
                                        .Amount = CheckItemLineRetNode.SelectSingleNode("./Amount").InnerText
                                    End If

                                    'CustomerRef
                                    If CheckItemLineRetNode.SelectSingleNode("./CustomerRef") Is Nothing = False Then

                                        'CustomerRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing = False Then
                                            .CustomerRef_ListID = CheckItemLineRetNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        End If

                                        'CustomerRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing = False Then
                                            .CustomerRef_FullName = CheckItemLineRetNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                        End If
                                    End If

                                    'ClassRef
                                    If CheckItemLineRetNode.SelectSingleNode("./ClassRef") Is Nothing = False Then

                                        'ClassRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./ClassRef/ListID") Is Nothing = False Then
                                            .ClassRef_ListID = CheckItemLineRetNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                        End If

                                        'ClassRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./ClassRef/FullName") Is Nothing = False Then
                                            .ClassRef_FullName = CheckItemLineRetNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                    End If

                                    'SalesTaxCodeRef
                                    If CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing = False Then

                                        'SalesTaxCodeRef ListID
                                        If CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing = False Then
                                            .SalesTaxCodeRef_ListID = CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        End If

                                        'SalesTaxCodeRef FullName
                                        If CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing = False Then
                                            .SalesTaxCodeRef_FullName = CheckItemLineRetNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                    End If

                                    'BillableStatus
                                    If CheckItemLineRetNode.SelectSingleNode("./BillableStatus") Is Nothing = False Then
                                        .BillableStatus = CheckItemLineRetNode.SelectSingleNode("./BillableStatus").InnerText
                                    End If

                                    'LinkedTxnID
                                    If CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID") Is Nothing = False Then
                                        .LinkedTxnID = CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    End If

                                    'LinkToTxnTxnLineID
                                    If CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID") Is Nothing = False Then
                                        .LinkedTxnLineID = CheckItemLineRetNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    End If

                                    'Data Ext
                                    Dim CheckDataExtList1 As XmlNodeList = CheckItemLineRetNode.SelectNodes("./DataExtRet")
                                    If CheckDataExtList1 Is Nothing = False Then
                                        ' Each nested line's custom fields come only from that
                                        ' line's own DataExtRet children, not from the group's.
                                        SetCustomFieldByTableNameQB("Item", CheckDataExtList1, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                    End If

                                End With

                                ' Nested item lines carry two keys, the check's TxnID and the
                                ' group's TxnLineID, so each can be traced to both its check and
                                ' its group.
                                ItemLineRet.PARENT_IDKEY = objCheck.TxnID
                                ItemLineRet.GroupPARENT_IDKEY = ItemGroupLineRet.TxnLineID
                                ' Numbering restarts at 1 in every group, using y: a check with
                                ' two groups of three lines each gives SeqNum 1, 2 and 3 in both
                                ' groups.
                                ItemLineRet.SeqNum = y + 1
                                ' Nested lines go into the group's own itemLineRetList, not
                                ' objCheck.itemLineRetList, so the check's list holds only
                                ' top-level item lines.
                                ItemGroupLineRet.itemLineRetList.Add(ItemLineRet)
                            Next

                        End If
                        ' The group is appended after its nested lines are attached, so it is
                        ' complete when it enters the check's list.
                        objCheck.itemGroupLineRetList.Add(ItemGroupLineRet)
                    Next

                End If
            End With

            ' The check is added only here, after every section has been read; an exception
            ' anywhere above skips this line and leaves the check out.
            _checkList.Add(objCheck)

        Catch ex As Exception
            ' Failures are logged and recorded with NewError and not rethrown, which lets
            ' WalkCheckQueryRs continue with the next CheckRet.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkCheckRet", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Delegate type with no parameters, so any method bound to it must be a parameterless Sub.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Methods bound to this delegate receive a sent count and a total count, both Integer, in that
    ''' order.
    ''' </summary>
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Methods bound to this delegate receive a table name as a String.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    ''' <summary>
    ''' This delegate has the same signature as ChildRecordEventEventHandler but is a distinct type,
    ''' so one method can be bound to either, yet an instance of one cannot be assigned to the
    ''' other.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Methods bound to this delegate receive a status text as a String.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
End Class
