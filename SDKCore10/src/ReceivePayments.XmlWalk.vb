' Turns an XML response into ReceivePayment objects appended to a list the caller supplies.
' WalkReceivePaymentQueryRs loads the response text and chooses the Add, Mod or Query response
' element. It records the first match in the shared gResponseNode and, when gStatusCode is not
' negative, hands each ReceivePaymentRet node to WalkReceivePaymentRet. That method builds one
' payment with its applied transactions and their linked transactions, giving each child a 1-based
' SeqNum and a PARENT_IDKEY equal to its parent's TxnID. Both methods stop when the shared gCancel
' flag is set, and they report exceptions through glog and NewError instead of rethrowing them.
Imports System.Xml
Partial Public Class ReceivePayments

    ''' <summary>
    ''' The two flags select which response element to read, and with both False the query response
    ''' is read. The list is filled in place, so payments parsed before a cancellation or an
    ''' exception stay in it.
    ''' </summary>
    Private Sub WalkReceivePaymentQueryRs(_receivePaymentList As List(Of ReceivePayment), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' Checked before any parsing, so a cancelled run does not load the XML at all.
            If gCancel Then Exit Sub
            Dim xmlReceivePaymentDoc As New XmlDocument
            ' Text passed in _Response wins, and when it is left at its default the shared
            ' gResponse is parsed instead. Malformed text makes LoadXml throw, which the Catch
            ' below reports.
            If _Response <> "" Then
                xmlReceivePaymentDoc.LoadXml(_Response)
            Else
                xmlReceivePaymentDoc.LoadXml(gResponse)
            End If
            Dim receivepaymentQBXml As XmlNodeList
            ' _AddRs is tested first, so if both flags are True the Add response is read and
            ' _ModRs is ignored.
            If _AddRs = True Then
                receivepaymentQBXml = xmlReceivePaymentDoc.GetElementsByTagName("ReceivePaymentAddRs")
            ElseIf _ModRs = True Then
                receivepaymentQBXml = xmlReceivePaymentDoc.GetElementsByTagName("ReceivePaymentModRs")
            Else
                receivepaymentQBXml = xmlReceivePaymentDoc.GetElementsByTagName("ReceivePaymentQueryRs")
            End If
            ' When no element of the chosen name exists, nothing is parsed, no error is reported
            ' and gResponseNode keeps whatever value it had.
            If receivepaymentQBXml.Count > 0 Then
                ' Only the first matching response element is kept. gResponseNode is set even when
                ' the status check below then skips the records.
                gResponseNode = receivepaymentQBXml.Item(0)
                ' gStatusCode is parsed as an integer on every call. A status of 0 lets the
                ' records through, a negative one skips them, and text that is not a number throws
                ' and is reported by the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' Every ReceivePaymentRet node the XPath finds is walked, in document order.
                    Dim receivepaymentRetList As XmlNodeList = gResponseNode.SelectNodes("//ReceivePaymentRet")
                    Dim t As Integer
                    For t = 0 To receivepaymentRetList.Count - 1
                        ' Cancellation is checked again between records, so payments already added
                        ' remain in the list when the loop stops early.
                        If gCancel Then Exit Sub
                        Dim receivepaymentRet As XmlNode = receivepaymentRetList.Item(t)
                        WalkReceivePaymentRet(receivepaymentRet, _receivePaymentList)
                    Next t
                End If
            End If
        Catch ex As Exception
            ' The error is logged and recorded with NewError under TableNameQB, then swallowed, so
            ' the caller gets no signal that parsing stopped part way.
            glog.LogEntry(gError, "Error Parsing ReceivePayment Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkReceivePaymentQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Reads one ReceivePaymentRet node into a new ReceivePayment and its child lists. When an
    ''' optional element is absent, the matching property is left untouched. The payment is appended
    ''' to _receivePaymentList only after every child has been read, so an early exit or an
    ''' exception adds nothing for this node.
    ''' </summary>
    Private Sub WalkReceivePaymentRet(ReceivePaymentRet As XmlNode, _receivePaymentList As List(Of ReceivePayment))
        Try
            If gCancel Then Exit Sub
            ' A null node is ignored silently rather than reported.
            If ReceivePaymentRet Is Nothing Then Exit Sub
            Dim thisReceivePayment As New ReceivePayment
            With thisReceivePayment
                ' TxnID is the one required element. Without it the whole record is skipped
                ' without logging, and its presence is what lets the children below use it as
                ' their PARENT_IDKEY.
                If ReceivePaymentRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = ReceivePaymentRet.SelectSingleNode("./TxnID").InnerText Else Exit Sub
                ' Timestamps and dates go through DateTimeFromQBToDB, while other scalar fields are copied as
                ' their inner text.
                If ReceivePaymentRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(ReceivePaymentRet.SelectSingleNode("./TimeCreated").InnerText)
                If ReceivePaymentRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(ReceivePaymentRet.SelectSingleNode("./TimeModified").InnerText)
                If ReceivePaymentRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ReceivePaymentRet.SelectSingleNode("./EditSequence").InnerText
                If ReceivePaymentRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = ReceivePaymentRet.SelectSingleNode("./TxnNumber").InnerText
                'Get the CustomerRef List ID and Name
                If ReceivePaymentRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    ' ListID and FullName inside a reference are each optional, so a reference can
                    ' fill one property and leave the other as it was. The same pattern holds for
                    ' every Ref block below.
                    If ReceivePaymentRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ReceivePaymentRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If ReceivePaymentRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ReceivePaymentRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                'Get the ARAccountRefID and Name
                If ReceivePaymentRet.SelectSingleNode("./ARAccountRef") IsNot Nothing Then
                    If ReceivePaymentRet.SelectSingleNode("./ARAccountRef/ListID") IsNot Nothing Then .ARAccountRef_ListID = ReceivePaymentRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If ReceivePaymentRet.SelectSingleNode("./ARAccountRef/FullName") IsNot Nothing Then .ARAccountRef_FullName = ReceivePaymentRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(ReceivePaymentRet.SelectSingleNode("./TxnDate").InnerText)
                If ReceivePaymentRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = ReceivePaymentRet.SelectSingleNode("./RefNumber").InnerText
                ' No numeric parsing or validation happens here, so amount text that is not a
                ' number is accepted as is.
                If ReceivePaymentRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = ReceivePaymentRet.SelectSingleNode("./TotalAmount").InnerText
                'Get the CurrencyRefID and Name
                If ReceivePaymentRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If ReceivePaymentRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = ReceivePaymentRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If ReceivePaymentRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = ReceivePaymentRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = ReceivePaymentRet.SelectSingleNode("./ExchangeRate").InnerText
                If ReceivePaymentRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = ReceivePaymentRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                'Get the PaymentMethodRefID and Name
                If ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef") IsNot Nothing Then
                    If ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/ListID") IsNot Nothing Then .PaymentMethodRef_ListID = ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/FullName") IsNot Nothing Then .PaymentMethodRef_FullName = ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = ReceivePaymentRet.SelectSingleNode("./Memo").InnerText
                'Get the DepositToAccountRefID and Name
                If ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef") IsNot Nothing Then
                    If ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/ListID") IsNot Nothing Then .DepositToAccountRef_ListID = ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    If ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/FullName") IsNot Nothing Then .DepositToAccountRef_FullName = ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./UnusedPayment") IsNot Nothing Then .UnusedPayment = ReceivePaymentRet.SelectSingleNode("./UnusedPayment").InnerText
                If ReceivePaymentRet.SelectSingleNode("./UnusedCredits") IsNot Nothing Then .UnusedCredits = ReceivePaymentRet.SelectSingleNode("./UnusedCredits").InnerText
                ' The credit card block is read only when CreditCardTxnInfo exists. Its input and
                ' result sections are checked separately, so either can be present without the
                ' other.
                If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                    If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                        ' Each field uses a full path from the payment node, so an element is
                        ' found only at exactly this nesting.
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then .CCTII_CreditCardNumber = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then .CCTII_ExpirationMonth = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then .CCTII_ExpirationYear = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then .CCTII_NameOnCard = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then .CCTII_CreditCardAddress = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then .CCTII_CreditCardPostalCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then .CCTII_CommercialCardCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then .CCTII_TransactionMode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then .CCTII_CreditCardTxnType = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                    End If
                    If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                        ' Result fields follow the same rule: each is copied only if its own
                        ' element exists under CreditCardTxnResultInfo.
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then .CCTRI_ResultCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then .CCTRI_ResultMessage = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then .CCTRI_CreditCardTransID = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then .CCTRI_MerchantAccountNumber = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then .CCTRI_AuthorizationCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then .CCTRI_AVSStreet = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then .CCTRI_AVSZip = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then .CCTRI_CardSecurityCodeMatch = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then .CCTRI_ReconBatchID = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then .CCTRI_PaymentGroupingCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then .CCTRI_PaymentStatus = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                        ' The authorization time is converted with DateTimeFromQBToDB like the other
                        ' timestamps. The authorization stamp next to it stays as raw text.
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then .CCTRI_TxnAuthorizationTime = DateTimeFromQBToDB(ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText)
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then .CCTRI_TxnAuthorizationStamp = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then .CCTRI_ClientTransID = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                    End If
                End If
                If ReceivePaymentRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ReceivePaymentRet.SelectSingleNode("./ExternalGUID").InnerText
                ' All DataExtRet children are collected together and resolved in one call below
                ' rather than one by one.
                Dim xnl As XmlNodeList = ReceivePaymentRet.SelectNodes("./DataExtRet")
                ' The node list, TableNameQB and all fifteen custom-field properties go to
                ' SetCustomFieldByTableNameQB together, so that method decides how each DataExtRet
                ' lands in a slot.
                If xnl IsNot Nothing Then SetCustomFieldByTableNameQB(TableNameQB, xnl, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                'Loop for AppliedorCreditAppliedorLinkedTxn in XMLnode
                Dim appliedToTxnNodeList As XmlNodeList = ReceivePaymentRet.SelectNodes("./AppliedToTxnRet")
                ' With zero AppliedToTxnRet children the loop runs no times and no applied
                ' transaction is added.
                If appliedToTxnNodeList IsNot Nothing Then
                    Dim t As Integer = 0
                    ' The object made here is replaced at the top of every pass. Creating a fresh
                    ' instance on each pass keeps every list entry a separate object, instead of
                    ' one object that is shared and overwritten.
                    Dim appliedToTxnRet As New AppliedToTxnRet
                    For t = 0 To appliedToTxnNodeList.Count - 1
                        appliedToTxnRet = New AppliedToTxnRet
                        Dim appliedToTxnNode As XmlNode = appliedToTxnNodeList.Item(t)
                        With appliedToTxnRet
                            ' The applied transaction's TxnID must be set before the linked loop,
                            ' because each LinkedTxn copies it as its PARENT_IDKEY. If the element
                            ' is absent, the children take whatever TxnID the new object starts
                            ' with.
                            If appliedToTxnNode.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = appliedToTxnNode.SelectSingleNode("./TxnID").InnerText
                            If appliedToTxnNode.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = appliedToTxnNode.SelectSingleNode("./TxnType").InnerText
                            ' The applied transaction's date is stored as raw text and is not
                            ' passed through DateTimeFromQBToDB like the payment's own dates.
                            If appliedToTxnNode.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = appliedToTxnNode.SelectSingleNode("./TxnDate").InnerText
                            If appliedToTxnNode.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = appliedToTxnNode.SelectSingleNode("./RefNumber").InnerText
                            If appliedToTxnNode.SelectSingleNode("./BalanceRemaining") IsNot Nothing Then .BalanceRemaining = appliedToTxnNode.SelectSingleNode("./BalanceRemaining").InnerText
                            If appliedToTxnNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = appliedToTxnNode.SelectSingleNode("./Amount").InnerText
                            If appliedToTxnNode.SelectSingleNode("./DiscountAmount") IsNot Nothing Then .DiscountAmount = appliedToTxnNode.SelectSingleNode("./DiscountAmount").InnerText
                            If appliedToTxnNode.SelectSingleNode("./DiscountAccountRef") IsNot Nothing Then
                                If appliedToTxnNode.SelectSingleNode("./DiscountAccountRef/ListID") IsNot Nothing Then .DiscountAccountRef_ListID = appliedToTxnNode.SelectSingleNode("./DiscountAccountRef/ListID").InnerText
                                If appliedToTxnNode.SelectSingleNode("./DiscountAccountRef/FullName") IsNot Nothing Then .DiscountAccountRef_FullName = appliedToTxnNode.SelectSingleNode("./DiscountAccountRef/FullName").InnerText
                            End If
                            'Process linked transaction
                            Dim xnlLinkedTxn As XmlNodeList = appliedToTxnNode.SelectNodes("./LinkedTxn")
                            ' Linked transactions use their own counter z, so their numbering
                            ' restarts at 1 under each applied transaction.
                            If xnlLinkedTxn IsNot Nothing Then
                                Dim linkedTxn As New LinkedTxn
                                Dim z As Integer = 0
                                'Loop for linkedtxn
                                For z = 0 To xnlLinkedTxn.Count - 1
                                    ' A new LinkedTxn is created on each pass, for the same reason
                                    ' as in the applied-transaction loop.
                                    linkedTxn = New LinkedTxn
                                    Dim linkedTxnNode As XmlNode = xnlLinkedTxn.Item(z)
                                    With linkedTxn
                                        If linkedTxnNode.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = linkedTxnNode.SelectSingleNode("./TxnID").InnerText
                                        If linkedTxnNode.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = linkedTxnNode.SelectSingleNode("./TxnType").InnerText
                                        ' Like the applied transaction's date, the linked date is
                                        ' stored as raw text and does not pass through
                                        ' DateTimeFromQBToDB.
                                        If linkedTxnNode.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = linkedTxnNode.SelectSingleNode("./TxnDate").InnerText
                                        If linkedTxnNode.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = linkedTxnNode.SelectSingleNode("./RefNumber").InnerText
                                        If linkedTxnNode.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = linkedTxnNode.SelectSingleNode("./LinkType").InnerText
                                        If linkedTxnNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = linkedTxnNode.SelectSingleNode("./Amount").InnerText
                                    End With
                                    ' Ties the linked transaction to its applied transaction, not
                                    ' to the payment, which gives a two-level chain of keys:
                                    ' payment to applied transaction to linked transaction.
                                    linkedTxn.PARENT_IDKEY = appliedToTxnRet.TxnID
                                    ' SeqNum is 1-based. For three LinkedTxn nodes, z runs 0, 1, 2
                                    ' and they get 1, 2 and 3; numbering then restarts for the
                                    ' next applied transaction.
                                    linkedTxn.SeqNum = z + 1
                                    appliedToTxnRet.linkedTxnList.Add(linkedTxn)
                                Next z
                            End If
                        End With
                        ' Uses the payment's TxnID, which is always set here because a missing
                        ' TxnID exits before any child is read.
                        appliedToTxnRet.PARENT_IDKEY = thisReceivePayment.TxnID
                        ' Uses the same 1-based numbering as the linked transactions: the first
                        ' AppliedToTxnRet node (t = 0) gets SeqNum 1 and the second gets 2.
                        appliedToTxnRet.SeqNum = t + 1
                        thisReceivePayment.appliedToTxnRetList.Add(appliedToTxnRet)
                    Next t
                End If
            End With
            ' Reached only when the TxnID was present and no exception occurred, so each appended
            ' payment carries every child parsed for it.
            _receivePaymentList.Add(thisReceivePayment)
        Catch ex As Exception
            ' Unlike the query walker, this logs only the exception message, with a fixed source
            ' label rather than gMyName. The record is dropped and the caller's loop moves on to
            ' the next node.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkReceivePaymentRet", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Delegate types for notifications: a parameterless cancel signal, a table name, a status
    ''' text, and two progress signatures that each take a sent count and a total count.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    ''' <summary>
    ''' Has the same signature as the child-record delegate, so a handler written for one fits the
    ''' other's parameters.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

End Class
