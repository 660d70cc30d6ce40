' Turns one bill-payment-by-credit-card XML node into a BillPaymentCreditCard object, with its
' AppliedToTxnRet children and each child's LinkedTxn entries, and appends the result to a list
' the caller supplies. Each child is tied to its parent by copying the parent's TxnID into
' PARENT_IDKEY and by a 1-based SeqNum taken from its position among its siblings. The walk does
' nothing when gCancel is set or the node is Nothing. Errors are logged and passed to NewError
' rather than rethrown, so a caller looping over many nodes keeps going. The class also declares
' delegate signatures for cancel, progress, table and status notifications.
Imports System.Xml
Partial Public Class BillPaymentCreditCards

    ''' <summary>
    ''' Walks a single record, not a whole response. The list is passed ByVal, but it is a reference
    ''' type, so the Add at the end changes the caller's own list, and it must not be Nothing.
    ''' </summary>
    Private Sub WalkBillPaymentCreditCardRet(ByVal BillPaymentCreditCardRet As XmlNode, ByVal _billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        Try
            ' gCancel is read only once, at entry, so a cancel raised while a record is being
            ' parsed does not stop that record.
            If gCancel Then
                Exit Sub
            End If
            'XML DOES NOT END IN RET. ALTHOUGH THE PURPOSE OF THIS SUB IS TO WALK ONE RECORD.
            'SO THIS COULD BE PASSED AS A NODE.
            'TAKE NOTE OF THAT IF YOU ARE FIXING A RUNTIME ERROR AND YOU EXPECT XMLROOT OR RET
            If BillPaymentCreditCardRet Is Nothing Then
                Exit Sub
            End If
            'Log Header or each record
            'if we need to open XML document to see exact field names, put a break point on next line
            Dim BillPaymentCreditCard As New BillPaymentCreditCard
            ' Each field is assigned only when its element is present; otherwise the property
            ' keeps whatever value New gave it. The "./" paths match direct children of this node
            ' only, and each lookup is run twice: once for the test and once for the read.
            With BillPaymentCreditCard
                ' TxnID is read first because it becomes PARENT_IDKEY for every AppliedToTxnRet
                ' built below. If the element is absent, the children get the property's default
                ' value instead.
                If Not BillPaymentCreditCardRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = BillPaymentCreditCardRet.SelectSingleNode("./TxnID").InnerText
                ' Header dates go through DateTimeFromQBToDB. The TxnDate values on applied and linked
                ' transactions below are stored as raw text.
                If Not BillPaymentCreditCardRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = DateTimeFromQBToDB(BillPaymentCreditCardRet.SelectSingleNode("./TimeCreated").InnerText)
                If Not BillPaymentCreditCardRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = DateTimeFromQBToDB(BillPaymentCreditCardRet.SelectSingleNode("./TimeModified").InnerText)
                If Not BillPaymentCreditCardRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = BillPaymentCreditCardRet.SelectSingleNode("./EditSequence").InnerText
                If Not BillPaymentCreditCardRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = BillPaymentCreditCardRet.SelectSingleNode("./TxnNumber").InnerText
                ' The ListID and FullName pair is read only when the enclosing reference element
                ' exists, and each half is checked separately, so a reference carrying only
                ' FullName still fills that one field.
                If Not BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef") Is Nothing Then
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/ListID") Is Nothing Then .PayeeEntityRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/FullName") Is Nothing Then .PayeeEntityRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If Not BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef") Is Nothing Then
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/ListID") Is Nothing Then .APAccountRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/FullName") Is Nothing Then .APAccountRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                If Not BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef") Is Nothing Then
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/ListID") Is Nothing Then .CreditCardAccountRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/ListID").InnerText
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/FullName") Is Nothing Then .CreditCardAccountRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./CreditCardAccountRef/FullName").InnerText
                End If
                If Not BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = BillPaymentCreditCardRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                ' The raw element text is assigned as it stands; any conversion depends on the
                ' declared type of the property.
                If Not BillPaymentCreditCardRet.SelectSingleNode("./Amount") Is Nothing Then .Amount = BillPaymentCreditCardRet.SelectSingleNode("./Amount").InnerText
                If Not BillPaymentCreditCardRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = DateTimeFromQBToDB(BillPaymentCreditCardRet.SelectSingleNode("./TxnDate").InnerText)
                If Not BillPaymentCreditCardRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = BillPaymentCreditCardRet.SelectSingleNode("./ExchangeRate").InnerText
                If Not BillPaymentCreditCardRet.SelectSingleNode("./AmountInHomeCurrency") Is Nothing Then .AmountInHomeCurrency = BillPaymentCreditCardRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If Not BillPaymentCreditCardRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = BillPaymentCreditCardRet.SelectSingleNode("./RefNumber").InnerText
                If Not BillPaymentCreditCardRet.SelectSingleNode("./Memo") Is Nothing Then .Memo = BillPaymentCreditCardRet.SelectSingleNode("./Memo").InnerText
                If Not BillPaymentCreditCardRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = BillPaymentCreditCardRet.SelectSingleNode("./ExternalGUID").InnerText
                ' With no matching children the node list is empty, the loop body never runs, and
                ' appliedToTxnRetList stays as the object created it.
                Dim AppliedToTxnRetList As XmlNodeList = BillPaymentCreditCardRet.SelectNodes("./AppliedToTxnRet")
                If Not AppliedToTxnRetList Is Nothing Then
                    Dim i As Integer = 0
                    Dim AppliedToTxnRet As AppliedToTxnRet
                    ' Position drives SeqNum. For example, three AppliedToTxnRet elements produce
                    ' children numbered 1, 2 and 3, in document order.
                    For i = 0 To AppliedToTxnRetList.Count - 1
                        AppliedToTxnRet = New AppliedToTxnRet
                        Dim AppliedToTxnRetNode As XmlNode = AppliedToTxnRetList.Item(i)
                        With AppliedToTxnRet
                            ' This TxnID must be set before the LinkedTxn loop, because each
                            ' linked entry copies it as PARENT_IDKEY.
                            If Not AppliedToTxnRetNode.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = AppliedToTxnRetNode.SelectSingleNode("./TxnID").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = AppliedToTxnRetNode.SelectSingleNode("./TxnType").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = AppliedToTxnRetNode.SelectSingleNode("./TxnDate").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = AppliedToTxnRetNode.SelectSingleNode("./RefNumber").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./BalanceRemaining") Is Nothing Then .BalanceRemaining = AppliedToTxnRetNode.SelectSingleNode("./BalanceRemaining").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = AppliedToTxnRetNode.SelectSingleNode("./Amount").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./DiscountAmount") Is Nothing Then .DiscountAmount = AppliedToTxnRetNode.SelectSingleNode("./DiscountAmount").InnerText
                            If Not AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef") Is Nothing Then
                                If Not AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/ListID") Is Nothing Then .DiscountAccountRef_ListID = AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/ListID").InnerText
                                If Not AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/FullName") Is Nothing Then .DiscountAccountRef_FullName = AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/FullName").InnerText
                            End If
                            Dim LinkedTxnList As XmlNodeList = AppliedToTxnRetNode.SelectNodes("./LinkedTxn")
                            If Not LinkedTxnList Is Nothing Then
                                Dim LinkedTxn As LinkedTxn
                                Dim j As Integer = 0
                                ' Linked entries are numbered per applied transaction. For
                                ' example, two applied transactions with two links each give
                                ' linked SeqNums 1, 2 and 1, 2, which are told apart only by
                                ' PARENT_IDKEY.
                                For j = 0 To LinkedTxnList.Count - 1
                                    LinkedTxn = New LinkedTxn
                                    Dim LinkedTxnNode As XmlNode = LinkedTxnList.Item(j)
                                    With LinkedTxn
                                        If Not LinkedTxnNode.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = LinkedTxnNode.SelectSingleNode("./TxnID").InnerText
                                        If Not LinkedTxnNode.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = LinkedTxnNode.SelectSingleNode("./TxnType").InnerText
                                        If Not LinkedTxnNode.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = LinkedTxnNode.SelectSingleNode("./TxnDate").InnerText
                                        If Not LinkedTxnNode.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = LinkedTxnNode.SelectSingleNode("./RefNumber").InnerText
                                        If Not LinkedTxnNode.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = LinkedTxnNode.SelectSingleNode("./LinkType").InnerText
                                        If Not LinkedTxnNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = LinkedTxnNode.SelectSingleNode("./Amount").InnerText
                                    End With
                                    ' This runs after the With block, so it reads the TxnID filled
                                    ' in at the top of this applied transaction's block.
                                    LinkedTxn.PARENT_IDKEY = AppliedToTxnRet.TxnID
                                    LinkedTxn.SeqNum = j + 1
                                    AppliedToTxnRet.linkedTxnList.Add(LinkedTxn)
                                Next 'j
                            End If
                        End With
                        ' The key and sequence are assigned after all linked entries are added.
                        ' They come from the header TxnID read at the start of the record and from
                        ' the outer counter i.
                        AppliedToTxnRet.PARENT_IDKEY = BillPaymentCreditCard.TxnID
                        AppliedToTxnRet.SeqNum = i + 1
                        BillPaymentCreditCard.appliedToTxnRetList.Add(AppliedToTxnRet)
                    Next 'i
                End If
            End With
            ' The record reaches the list only if every step above succeeded. An exception
            ' anywhere drops the whole record, including children already parsed, while records
            ' added by earlier calls stay in the list.
            _billPaymentCreditCardList.Add(BillPaymentCreditCard)
        Catch ex As Exception
            ' Only the exception message is logged; the stack trace is not kept.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            ' The failure is recorded against TableNameQB and this method's name, and the
            ' exception is swallowed. Callers cannot tell from the return that a record was
            ' skipped; they must check the recorded errors.
            NewError(TableNameQB, "WalkBillPaymentCreditCardRet", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' These are signatures only, for notifications raised elsewhere. The two record-level
    ''' delegates take a sent count and a total count, and the others take no arguments, a table
    ''' name or a status string.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ChildRecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(ByVal _TableName As String)
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
End Class
