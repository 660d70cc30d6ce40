' Turns a QBXML response into BillPaymentCheck objects that are appended to a list the caller
' supplies. WalkBillPaymentCheckQueryRs parses either the response text it is given or the shared
' gResponse. It stores the first Add, Mod or Query response element in gResponseNode, stops if
' gStatusCode is negative, and passes each BillPaymentCheckRet node to WalkBillPaymentCheckRet.
' That method copies the text of each element present onto a new object and builds its
' AppliedToTxnRet children and their LinkedTxn grandchildren, each with a parent key and a 1-based
' sequence number. Both methods honour the shared gCancel flag, and both report exceptions through
' glog and NewError instead of rethrowing them.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class BillPaymentChecks

#Region "Walk-the-Tree QBXML BillPaymentCheck and add to List<of BillPaymentCheck>"

    ''' <summary>
    ''' Fills _billPaymentCheckList from one response. With no response text passed, the shared
    ''' gResponse is parsed instead. _AddRs and _ModRs choose which response element is looked for,
    ''' and if neither is set the query response is used.
    ''' </summary>
    Private Sub WalkBillPaymentCheckQueryRs(_billPaymentCheckList As List(Of BillPaymentCheck), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            ' A cancelled run returns before any parsing, so the list is left exactly as it was
            ' passed in.
            If gCancel Then Exit Sub

            Dim xmlDoc As New Xml.XmlDocument

            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If

            Dim RootElement As Xml.XmlNodeList

            ' _AddRs is tested first, so if a caller sets both flags the Add response element is
            ' used and _ModRs is ignored.
            If _AddRs Then
                RootElement = xmlDoc.GetElementsByTagName("BillPaymentCheckAddRs")
            ElseIf _ModRs Then
                RootElement = xmlDoc.GetElementsByTagName("BillPaymentCheckModRs")
            Else
                RootElement = xmlDoc.GetElementsByTagName("BillPaymentCheckQueryRs")
            End If

            ' If the chosen response element does not occur, the method returns without changing
            ' gResponseNode or the list.
            If RootElement.Count > 0 Then
                ' Only the first matching element is kept. gResponseNode is set before the status
                ' check, so it is updated even when the status then stops the walk.
                gResponseNode = RootElement.Item(0)

                ' A negative status adds no records. A gStatusCode that Convert.ToInt32 cannot
                ' read throws, and the Catch below logs that exception.
                If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

                ' An XPath that starts with // searches the whole document from its root, not just
                ' below gResponseNode. So every BillPaymentCheckRet in the response is walked,
                ' whichever response element was matched.
                Dim BillPaymentCheckRetNodeList As Xml.XmlNodeList = gResponseNode.SelectNodes("//BillPaymentCheckRet")

                For Idx As Integer = 0 To BillPaymentCheckRetNodeList.Count - 1
                    ' Cancel is checked again before each record, so records already walked stay
                    ' in the list when a run is cancelled partway.
                    If gCancel Then Exit Sub
                    WalkBillPaymentCheckRet(BillPaymentCheckRetNodeList.Item(Idx), _billPaymentCheckList)
                Next
            End If

        Catch ex As Exception
            ' Any failure here, such as malformed XML, ends the walk. The list keeps the records
            ' added before the failure.
            glog.LogEntry(gError, "Error Parsing BillPaymentCheck Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkBillPaymentCheckQueryRs", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one BillPaymentCheck from a single Ret node and appends it to the list. Errors are
    ''' caught here, so one bad record is dropped while the caller's loop goes on to the next node.
    ''' </summary>
    Private Sub WalkBillPaymentCheckRet(BillPaymentCheckRet As Xml.XmlNode, _billPaymentCheckList As List(Of BillPaymentCheck))

        Try
            If gCancel Then Exit Sub

            ' A missing node is skipped quietly and nothing is added for it.
            If BillPaymentCheckRet Is Nothing Then Exit Sub

            Dim _billPaymentCheck As New BillPaymentCheck

            With _billPaymentCheck
                ' Each element is copied only when it is present. A missing element leaves the
                ' property at whatever value a new BillPaymentCheck holds. TxnID is read first
                ' because the child records below use it as their parent key.
                If BillPaymentCheckRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = BillPaymentCheckRet.SelectSingleNode("./TxnID").InnerText
                ' TimeCreated, TimeModified and TxnDate go through DateTimeFromQBToDB. The TxnDate values of
                ' applied and linked transactions below are stored as raw text.
                If BillPaymentCheckRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = DateTimeFromQBToDB(BillPaymentCheckRet.SelectSingleNode("./TimeCreated").InnerText)
                If BillPaymentCheckRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = DateTimeFromQBToDB(BillPaymentCheckRet.SelectSingleNode("./TimeModified").InnerText)
                If BillPaymentCheckRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = BillPaymentCheckRet.SelectSingleNode("./EditSequence").InnerText
                If BillPaymentCheckRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = BillPaymentCheckRet.SelectSingleNode("./TxnNumber").InnerText
                ' The ListID and FullName of a reference are looked up only when the reference
                ' element exists. A reference that carries only a ListID leaves FullName unset.
                If BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing Then
                    If BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing Then .PayeeEntityRef_ListID = BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing Then .PayeeEntityRef_FullName = BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If BillPaymentCheckRet.SelectSingleNode("./APAccountRef") IsNot Nothing Then
                    If BillPaymentCheckRet.SelectSingleNode("./APAccountRef/ListID") IsNot Nothing Then .APAccountRef_ListID = BillPaymentCheckRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./APAccountRef/FullName") IsNot Nothing Then .APAccountRef_FullName = BillPaymentCheckRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                If BillPaymentCheckRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = DateTimeFromQBToDB(BillPaymentCheckRet.SelectSingleNode("./TxnDate").InnerText)
                If BillPaymentCheckRet.SelectSingleNode("./BankAccountRef") IsNot Nothing Then
                    If BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID") IsNot Nothing Then .BankAccountRef_ListID = BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName") IsNot Nothing Then .BankAccountRef_FullName = BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName").InnerText
                End If
                ' Amount, ExchangeRate and AmountInHomeCurrency are assigned the raw element text,
                ' with no parsing in this method.
                If BillPaymentCheckRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = BillPaymentCheckRet.SelectSingleNode("./Amount").InnerText
                If BillPaymentCheckRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If BillPaymentCheckRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = BillPaymentCheckRet.SelectSingleNode("./ExchangeRate").InnerText
                If BillPaymentCheckRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then .AmountInHomeCurrency = BillPaymentCheckRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If BillPaymentCheckRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = BillPaymentCheckRet.SelectSingleNode("./RefNumber").InnerText
                If BillPaymentCheckRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = BillPaymentCheckRet.SelectSingleNode("./Memo").InnerText
                ' The nested Address block is flattened into separate Address_ properties on the
                ' same object, one for each sub-element found.
                If BillPaymentCheckRet.SelectSingleNode("./Address") IsNot Nothing Then
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then .Address_Addr1 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr1").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then .Address_Addr2 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr2").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then .Address_Addr3 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr3").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then .Address_Addr4 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr4").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then .Address_Addr5 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr5").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/City") IsNot Nothing Then .Address_City = BillPaymentCheckRet.SelectSingleNode("./Address/City").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/State") IsNot Nothing Then .Address_State = BillPaymentCheckRet.SelectSingleNode("./Address/State").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then .Address_PostalCode = BillPaymentCheckRet.SelectSingleNode("./Address/PostalCode").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Country") IsNot Nothing Then .Address_Country = BillPaymentCheckRet.SelectSingleNode("./Address/Country").InnerText
                    If BillPaymentCheckRet.SelectSingleNode("./Address/Note") IsNot Nothing Then .Address_Note = BillPaymentCheckRet.SelectSingleNode("./Address/Note").InnerText
                End If
                ' IsToBePrinted is assigned the element's text as written in the response, without
                ' being converted here.
                If BillPaymentCheckRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then .IsToBePrinted = BillPaymentCheckRet.SelectSingleNode("./IsToBePrinted").InnerText
                If BillPaymentCheckRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = BillPaymentCheckRet.SelectSingleNode("./ExternalGUID").InnerText
                ' When the check has no AppliedToTxnRet children, the loop below runs zero times
                ' and appliedToTxnRetList gets no entries.
                Dim AppliedToTxnRetNodeList As Xml.XmlNodeList = BillPaymentCheckRet.SelectNodes("./AppliedToTxnRet")
                If AppliedToTxnRetNodeList IsNot Nothing Then
                    Dim ix As Integer = 0
                    Dim _appliedToTxnRet As AppliedToTxnRet
                    ' Each applied transaction becomes its own AppliedToTxnRet object. Its fields
                    ' are read only from the elements directly under that node.
                    For ix = 0 To AppliedToTxnRetNodeList.Count - 1
                        _appliedToTxnRet = New AppliedToTxnRet
                        Dim AppliedToTxnRetNode As Xml.XmlNode = AppliedToTxnRetNodeList.Item(ix)
                        With _appliedToTxnRet
                            If AppliedToTxnRetNode.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = AppliedToTxnRetNode.SelectSingleNode("./TxnID").InnerText
                            If AppliedToTxnRetNode.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = AppliedToTxnRetNode.SelectSingleNode("./TxnType").InnerText
                            If AppliedToTxnRetNode.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = AppliedToTxnRetNode.SelectSingleNode("./TxnDate").InnerText
                            If AppliedToTxnRetNode.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = AppliedToTxnRetNode.SelectSingleNode("./RefNumber").InnerText
                            If AppliedToTxnRetNode.SelectSingleNode("./BalanceRemaining") IsNot Nothing Then .BalanceRemaining = AppliedToTxnRetNode.SelectSingleNode("./BalanceRemaining").InnerText
                            If AppliedToTxnRetNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = AppliedToTxnRetNode.SelectSingleNode("./Amount").InnerText
                            If AppliedToTxnRetNode.SelectSingleNode("./DiscountAmount") IsNot Nothing Then .DiscountAmount = AppliedToTxnRetNode.SelectSingleNode("./DiscountAmount").InnerText
                            ' The discount account and class references follow the same pattern as
                            ' the references above: the child values are read only when the parent
                            ' element is present.
                            If AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef") IsNot Nothing Then
                                If AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/ListID") IsNot Nothing Then .DiscountAccountRef_ListID = AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/ListID").InnerText
                                If AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/FullName") IsNot Nothing Then .DiscountAccountRef_FullName = AppliedToTxnRetNode.SelectSingleNode("./DiscountAccountRef/FullName").InnerText
                            End If
                            If AppliedToTxnRetNode.SelectSingleNode("./DiscountClassRef") IsNot Nothing Then
                                If AppliedToTxnRetNode.SelectSingleNode("./DiscountClassRef/ListID") IsNot Nothing Then .DiscountClassRef_ListID = AppliedToTxnRetNode.SelectSingleNode("./DiscountClassRef/ListID").InnerText
                                If AppliedToTxnRetNode.SelectSingleNode("./DiscountClassRef/FullName") IsNot Nothing Then .DiscountClassRef_FullName = AppliedToTxnRetNode.SelectSingleNode("./DiscountClassRef/FullName").InnerText
                            End If

                            ' LinkedTxn nodes are looked up relative to the current applied
                            ' transaction, so links from other applied transactions are never
                            ' mixed in.
                            Dim LinkedTxnNodeList As Xml.XmlNodeList = AppliedToTxnRetNode.SelectNodes("./LinkedTxn")
                            If LinkedTxnNodeList IsNot Nothing Then
                                Dim LinkedTxn As LinkedTxn
                                Dim k As Integer = 0
                                For k = 0 To LinkedTxnNodeList.Count - 1
                                    LinkedTxn = New LinkedTxn
                                    Dim LinkedTxnNode As Xml.XmlNode = LinkedTxnNodeList.Item(k)
                                    With LinkedTxn
                                        If LinkedTxnNode.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = LinkedTxnNode.SelectSingleNode("./TxnID").InnerText
                                        If LinkedTxnNode.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = LinkedTxnNode.SelectSingleNode("./TxnType").InnerText
                                        ' TxnDate is kept as raw text here, just as for the
                                        ' applied transaction above.
                                        If LinkedTxnNode.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = LinkedTxnNode.SelectSingleNode("./TxnDate").InnerText
                                        If LinkedTxnNode.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = LinkedTxnNode.SelectSingleNode("./RefNumber").InnerText
                                        If LinkedTxnNode.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = LinkedTxnNode.SelectSingleNode("./LinkType").InnerText
                                        If LinkedTxnNode.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = LinkedTxnNode.SelectSingleNode("./Amount").InnerText

                                        ' The parent key is the applied transaction's TxnID, which
                                        ' was assigned earlier in this block, so that assignment
                                        ' must stay before this loop. If the applied transaction
                                        ' has no TxnID, the parent key holds whatever value its
                                        ' TxnID property starts with.
                                        .PARENT_IDKEY = _appliedToTxnRet.TxnID
                                        ' Sequence numbers start at 1 and restart for each applied
                                        ' transaction. For example, the second LinkedTxn under any
                                        ' AppliedToTxnRet gets SeqNum 2.
                                        .SeqNum = k + 1
                                    End With
                                    _appliedToTxnRet.linkedTxnList.Add(LinkedTxn)
                                Next
                            End If

                            ' Applied transactions are keyed to the check's TxnID, which was read
                            ' at the top of the outer With block.
                            .PARENT_IDKEY = _billPaymentCheck.TxnID
                            ' For example, the third AppliedToTxnRet element of a check gets ix =
                            ' 2, so its SeqNum is 3.
                            .SeqNum = ix + 1
                        End With

                        _billPaymentCheck.appliedToTxnRetList.Add(_appliedToTxnRet)
                    Next
                End If
            End With

            ' The check is appended only after all its children are built. An exception anywhere
            ' above means this check is left out of the list entirely.
            _billPaymentCheckList.Add(_billPaymentCheck)

        Catch ex As Exception
            ' The exception message is logged and then passed to NewError under this method's
            ' name.
            glog.LogEntry(gError, ex.Message, "IxlaTraDesktop", False)
            NewError(TableNameQB, "WalkBillPaymentCheckRet", ex.Message, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Handler signatures for progress reporting: a child table name, sent and total counts for
    ''' child records and for records, a cancel signal, and a status text.
    ''' </summary>
    Public Delegate Sub ChildTableEventEventHandler(_TableName As String)
    Public Delegate Sub ChildRecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub StatusEventEventHandler(_Status As String)
End Class
