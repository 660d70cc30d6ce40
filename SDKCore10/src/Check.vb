' Holds one check transaction as flat string fields plus lists of child lines, fills those fields
' from a database row, and writes them as XML elements into the shared gXmlBuilder for an add or a
' modify request. SetDataFromDB loads the fields. CheckBeforeSend_AddRq or CheckBeforeSend_ModRq
' validates them, and BuildXml_AddRq or BuildXml_ModRq then appends the request body inside
' whatever element the caller has already opened on gXmlBuilder; neither builder opens or closes
' that enclosing element. Each public function returns an empty string on success and the
' exception message on failure, after logging the error against gIDKEYUpdating, which
' SetDataFromDB sets from TxnID. When gSortRecordsBySeqNum is on, the builders reorder the child
' lists by SeqNum just before writing them, so the output follows SeqNum rather than load order.
Imports DataProcessingBlocks


Public Class Check
#Region "Public Properties of Check"
    ''' <summary>
    ''' The builders write appliedToTxnRetList, expenseLineRetList and itemLineRetList, and the sort
    ''' helpers replace those three fields with new list instances. A reference to one of these
    ''' lists taken before a build may therefore no longer be the list the object holds afterwards.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)
    ''' <summary>
    ''' Every scalar field is a string that defaults to "". The builders treat "" as "not set" and
    ''' leave out the matching element, so no field can be sent as an explicit empty value.
    ''' </summary>
    Public TxnID As String = ""
Public TimeCreated As String = ""
Public TimeModified As String = ""
Public EditSequence As String = ""
Public TxnNumber As String = ""
Public AccountRef_ListID As String = ""
Public AccountRef_FullName As String = ""
Public PayeeEntityRef_ListID As String = ""
Public PayeeEntityRef_FullName As String = ""
Public RefNumber As String = ""
Public TxnDate As String = ""
Public Amount As String = ""
Public CurrencyRef_ListID As String = ""
Public CurrencyRef_FullName As String = ""
Public ExchangeRate As String = ""
Public AmountInHomeCurrency As String = ""
Public Memo As String = ""
Public Address_Addr1 As String = ""
Public Address_Addr2 As String = ""
Public Address_Addr3 As String = ""
Public Address_Addr4 As String = ""
Public Address_Addr5 As String = ""
Public Address_City As String = ""
Public Address_State As String = ""
Public Address_PostalCode As String = ""
Public Address_Country As String = ""
Public Address_Note As String = ""
Public IsToBePrinted As String = ""
Public IsTaxIncluded As String = ""
Public SalesTaxCodeRef_ListID As String = ""
Public SalesTaxCodeRef_FullName As String = ""
Public ExternalGUID As String = ""
Public UserData As String = ""
Public Operation As String = ""

#End Region

#Region "Public Sub SetDataFromDB"


    ''' <summary>
    ''' SetData from DB by passing DataReader by reference
    ''' </summary>
    ''' <param name="dr">DataReader by reference</param>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Each column is read by name, and DBNull becomes "" so that it counts as unset in the
        ' builders. If a column is absent from the reader, the read throws and the catch logs it.
        ' Fields after the failing column keep whatever values they held before the call.
        Try
            If IsDBNull(dr("TxnID"))        Then    TxnID = "" Else TxnID = dr("TxnID")
                ' gIDKEYUpdating is a shared global. It is set as soon as TxnID is read, so a
                ' failure on any later column, and errors in this object's other methods, are
                ' logged with this check's TxnID. If reading TxnID itself fails, the key from the
                ' previous record remains.
                gIDKEYUpdating = TxnID

        If IsDBNull(dr("TimeCreated"))      Then    TimeCreated = "" Else TimeCreated = dr("TimeCreated")
        If IsDBNull(dr("TimeModified"))     Then    TimeModified = "" Else TimeModified = dr("TimeModified")
        If IsDBNull(dr("EditSequence"))     Then    EditSequence = "" Else EditSequence = dr("EditSequence")
        If IsDBNull(dr("TxnNumber"))        Then    TxnNumber = "" Else TxnNumber = dr("TxnNumber")
        If IsDBNull(dr("AccountRef_ListID"))         Then    AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
        If IsDBNull(dr("AccountRef_FullName"))       Then    AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
        If IsDBNull(dr("PayeeEntityRef_ListID"))         Then    PayeeEntityRef_ListID = "" Else PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID")
        If IsDBNull(dr("PayeeEntityRef_FullName"))       Then    PayeeEntityRef_FullName = "" Else PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName")
        If IsDBNull(dr("RefNumber"))        Then    RefNumber = "" Else RefNumber = dr("RefNumber")
        If IsDBNull(dr("TxnDate"))          Then    TxnDate = "" Else TxnDate = dr("TxnDate")
        If IsDBNull(dr("Amount"))           Then    Amount = "" Else Amount = dr("Amount")
        If IsDBNull(dr("CurrencyRef_ListID"))        Then    CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
        If IsDBNull(dr("CurrencyRef_FullName"))      Then    CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
        If IsDBNull(dr("ExchangeRate"))     Then    ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
        If IsDBNull(dr("AmountInHomeCurrency"))      Then    AmountInHomeCurrency = "" Else AmountInHomeCurrency = dr("AmountInHomeCurrency")
        If IsDBNull(dr("Memo"))             Then    Memo = "" Else Memo = dr("Memo")
        If IsDBNull(dr("Address_Addr1"))             Then    Address_Addr1 = "" Else Address_Addr1 = dr("Address_Addr1")
        If IsDBNull(dr("Address_Addr2"))             Then    Address_Addr2 = "" Else Address_Addr2 = dr("Address_Addr2")
        If IsDBNull(dr("Address_Addr3"))             Then    Address_Addr3 = "" Else Address_Addr3 = dr("Address_Addr3")
        If IsDBNull(dr("Address_Addr4"))             Then    Address_Addr4 = "" Else Address_Addr4 = dr("Address_Addr4")
        If IsDBNull(dr("Address_Addr5"))             Then    Address_Addr5 = "" Else Address_Addr5 = dr("Address_Addr5")
        If IsDBNull(dr("Address_City"))              Then    Address_City = "" Else Address_City = dr("Address_City")
        If IsDBNull(dr("Address_State"))             Then    Address_State = "" Else Address_State = dr("Address_State")
        If IsDBNull(dr("Address_PostalCode")) Then Address_PostalCode = "" Else Address_PostalCode = dr("Address_PostalCode")
        If IsDBNull(dr("Address_Country")) Then Address_Country = "" Else Address_Country = dr("Address_Country")
        If IsDBNull(dr("Address_Note"))      Then    Address_Note = "" Else Address_Note = dr("Address_Note")
        If IsDBNull(dr("IsToBePrinted"))      Then    IsToBePrinted = "" Else IsToBePrinted = dr("IsToBePrinted")
        If IsDBNull(dr("IsTaxIncluded"))      Then    IsTaxIncluded = "" Else IsTaxIncluded = dr("IsTaxIncluded")
        If IsDBNull(dr("SalesTaxCodeRef_ListID"))             Then    SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
        If IsDBNull(dr("SalesTaxCodeRef_FullName"))             Then    SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
        If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
        If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
        ' Operation alone is lower-cased on load, so a stored "ADD" is held as "add".
        If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' The error goes both to the log and to NewError, tagged with the class and method
            ' names. The Sub then returns normally and gives no result that signals the failure.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' An account reference is the only requirement checked for an add, and either ListID or
    ''' FullName satisfies it. The error text is built by concatenation, so further checks can
    ''' append to the same string, and "" means the check passed.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try

            Dim CheckBeforeSend_AddRqError As String = ""

            If (AccountRef_ListID = "" And AccountRef_FullName = "") Then
                CheckBeforeSend_AddRqError = CheckBeforeSend_AddRqError & "To add a Check, you need to enter an account ListID or FullName."
            End If

            Return CheckBeforeSend_AddRqError

        Catch ex As Exception
            ' On an exception the message itself is returned, so the caller sees a non-empty
            ' result just as it would for a validation failure.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' No field is checked for a modify request, so the result is "" unless an exception occurs.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim CheckBeforeSend_ModRqError As String = ""

            Return CheckBeforeSend_ModRqError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

#Region "Public Sub BuildXMLAddRq"
    ''' <summary>
    ''' The order of the blocks below is the order of the output elements, so moving a block changes
    ''' the XML sequence. Optional values are written only when non-empty.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' gXmlBuilder is a shared global, so each element is appended to whatever aggregate
            ' the builder currently has open.
            With gXmlBuilder

                ' Each reference aggregate (account, payee, sales tax code) is opened only when
                ' its ListID or FullName is set. Inside it ListID takes precedence: with both set
                ' only ListID is written, so FullName is sent only when ListID is empty.
                If Not (AccountRef_ListID = "" And AccountRef_FullName = "") Then
                    .OpenAggregateOnly("AccountRef", "", "", "")

                    If Not (AccountRef_ListID = "") Then
                        .CreateElement("ListID", AccountRef_ListID)
                    End If
                    If Not (AccountRef_FullName = "") And (AccountRef_ListID = "") Then
                        .CreateElement("FullName", AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")
                End If

                If Not (PayeeEntityRef_ListID = "" And PayeeEntityRef_FullName = "") Then
                    .OpenAggregateOnly("PayeeEntityRef", "", "", "")

                    If Not (PayeeEntityRef_ListID = "") Then
                        .CreateElement("ListID", PayeeEntityRef_ListID)
                    End If
                    If Not (PayeeEntityRef_FullName = "") And (PayeeEntityRef_ListID = "") Then
                        .CreateElement("FullName", PayeeEntityRef_FullName)
                    End If
                    .EndAggregate("PayeeEntityRef")
                End If

                If Not (RefNumber = "") Then .CreateElement("RefNumber", RefNumber)
                ' The formatted date is computed twice. If QBFormatDate returns "" for the stored
                ' TxnDate, no TxnDate element is written.
                If Not (TxnDate = "") Then
                    If Not (.QBFormatDate(TxnDate) = "") Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                End If
                If Not (Memo = "") Then .CreateElement("Memo", Memo)

                ' The Address aggregate is written when any one address field is non-empty, and it
                ' then contains only the non-empty sub-elements. For example, with only City and
                ' Country set it holds just City and Country.
                If Not (Address_Addr1 = "" And Address_Addr2 = "" And Address_Addr3 = "" And Address_Addr4 = "" And
                        Address_Addr5 = "" And Address_City = "" And Address_State = "" And Address_PostalCode = "" _
                        And Address_Country = "" And Address_Note = "" And Address_PostalCode = "" And Address_State = "") Then
                    .OpenAggregateOnly("Address", "", "", "")
                    If Not (Address_Addr1 = "") Then .CreateElement("Addr1", Address_Addr1)
                    If Not (Address_Addr2 = "") Then .CreateElement("Addr2", Address_Addr2)
                    If Not (Address_Addr3 = "") Then .CreateElement("Addr3", Address_Addr3)
                    If Not (Address_Addr4 = "") Then .CreateElement("Addr4", Address_Addr4)
                    If Not (Address_Addr5 = "") Then .CreateElement("Addr5", Address_Addr5)
                    If Not (Address_City = "") Then .CreateElement("City", Address_City)
                    If Not (Address_State = "") Then .CreateElement("State", Address_State)
                    If Not (Address_PostalCode = "") Then .CreateElement("PostalCode", Address_PostalCode)
                    If Not (Address_Country = "") Then .CreateElement("Country", Address_Country)
                    If Not (Address_Note = "") Then .CreateElement("Note", Address_Note)
                    .EndAggregate("Address")
                End If

                ' IsToBePrinted is passed through QBFormatBoolean before it is written; "" leaves
                ' it out.
                If Not (IsToBePrinted = "") Then .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                ' IsTaxIncluded is written only when gQBAU, gQBCA or gQBUK is set, and only for
                ' values other than "", "0" and "False". The tests are case-sensitive, so "false"
                ' still reaches QBFormatBoolean while "False" is dropped.
                If (gQBAU) Or (gQBCA) Or (gQBUK) Then
                    If Not (IsTaxIncluded = "") And Not (IsTaxIncluded = "0") And Not (IsTaxIncluded = "False") Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                If Not (SalesTaxCodeRef_ListID = "" And SalesTaxCodeRef_FullName = "") Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")

                    If Not (SalesTaxCodeRef_ListID = "") Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If
                    If Not (SalesTaxCodeRef_FullName = "") And (SalesTaxCodeRef_ListID = "") Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("SalesTaxCodeRef")
                End If

                ' Decimal.Parse uses the current culture and throws on text that is not a number,
                ' such as "abc". The catch then returns the message, and the elements already
                ' appended stay in gXmlBuilder.
                If Not (ExchangeRate = "") Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))

                If Not (ExternalGUID = "") Then .CreateElement("ExternalGUID", ExternalGUID)

                ' Each list is sorted in place on its field right before it is written, and only
                ' when gSortRecordsBySeqNum is set.
                If gSortRecordsBySeqNum Then
                    SortApplyCheckToTxnAddBySeqNum()
                End If
                ' Entries with an empty TxnID are skipped entirely. An entry with a TxnID but no
                ' Amount still produces an ApplyCheckToTxnAdd containing only TxnID. Amounts go
                ' through QBFormatDecimalTotal, not the QBFormatDecimal used for ExchangeRate.
                For Each apt As AppliedToTxnRet In appliedToTxnRetList
                    If Not (apt.TxnID = "") Then
                        .OpenAggregateOnly("ApplyCheckToTxnAdd", "", "", "")
                        .CreateElement("TxnID", apt.TxnID)
                        If Not (apt.Amount = "") Then
                            .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(apt.Amount)))
                        End If
                        .EndAggregate("ApplyCheckToTxnAdd")
                    End If
                Next
                If gSortRecordsBySeqNum Then
                    SortExpenseLineRetBySeqNum()
                End If
                ' Each line appends its own elements to the same gXmlBuilder, so all expense lines
                ' precede all item lines in the output.
                For Each e As ExpenseLineRet In expenseLineRetList
                    e.BuildXml_AddRq()
                Next
                If gSortRecordsBySeqNum Then
                    SortItemLineRetBySeqNum()
                End If
                For Each e As ItemLineRet In itemLineRetList
                    e.BuildXml_AddRq()
                Next
            End With
            ' "" signals success; an exception instead returns its message.
            Return ""

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region

#Region "Public Sub BuildXmlModRq"
    ''' <summary>
    ''' The modify body differs from the add body in a few ways: TxnID and EditSequence lead,
    ''' ExternalGUID is not written, applied transactions use ApplyCheckToTxnMod, and the lines call
    ''' their BuildXml_ModRq. The rest follows the same order and the same empty-value rules.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' TxnID and EditSequence come first and are omitted when empty;
                ' CheckBeforeSend_ModRq does not require them.
                If Not (TxnID = "") Then .CreateElement("TxnID", TxnID)
                If Not (EditSequence = "") Then .CreateElement("EditSequence", EditSequence)

                If Not (AccountRef_ListID = "" And AccountRef_FullName = "") Then
                    .OpenAggregateOnly("AccountRef", "", "", "")

                    If Not (AccountRef_ListID = "") Then
                        .CreateElement("ListID", AccountRef_ListID)
                    End If
                    If Not (AccountRef_FullName = "") And (AccountRef_ListID = "") Then
                        .CreateElement("FullName", AccountRef_FullName)
                    End If
                    .EndAggregate("AccountRef")
                End If

                If Not (PayeeEntityRef_ListID = "" And PayeeEntityRef_FullName = "") Then
                    .OpenAggregateOnly("PayeeEntityRef", "", "", "")

                    ' As in the add body, ListID takes precedence over FullName.
                    If Not (PayeeEntityRef_ListID = "") Then .CreateElement("ListID", PayeeEntityRef_ListID)
                    If Not (PayeeEntityRef_FullName = "") And (PayeeEntityRef_ListID = "") Then
                        .CreateElement("FullName", PayeeEntityRef_FullName)
                    End If
                    .EndAggregate("PayeeEntityRef")
                End If

                If Not (RefNumber = "") Then .CreateElement("RefNumber", RefNumber)
                If Not (TxnDate = "") Then
                    If Not (.QBFormatDate(TxnDate) = "") Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                End If
                If Not (Memo = "") Then .CreateElement("Memo", Memo)

                If Not (Address_Addr1 = "" And Address_Addr2 = "" And Address_Addr3 = "" And Address_Addr4 = "" And
                        Address_Addr5 = "" And Address_City = "" And Address_State = "" And Address_PostalCode = "" _
                        And Address_Country = "" And Address_Note = "" And Address_PostalCode = "" And Address_State = "") Then
                    .OpenAggregateOnly("Address", "", "", "")

                    If Not (Address_Addr1 = "") Then .CreateElement("Addr1", Address_Addr1)
                    If Not (Address_Addr2 = "") Then .CreateElement("Addr2", Address_Addr2)
                    If Not (Address_Addr3 = "") Then .CreateElement("Addr3", Address_Addr3)
                    If Not (Address_Addr4 = "") Then .CreateElement("Addr4", Address_Addr4)
                    If Not (Address_Addr5 = "") Then .CreateElement("Addr5", Address_Addr5)
                    If Not (Address_City = "") Then .CreateElement("City", Address_City)
                    If Not (Address_State = "") Then .CreateElement("State", Address_State)
                    If Not (Address_PostalCode = "") Then .CreateElement("PostalCode", Address_PostalCode)
                    If Not (Address_Country = "") Then .CreateElement("Country", Address_Country)
                    If Not (Address_Note = "") Then .CreateElement("Note", Address_Note)
                    .EndAggregate("Address")
                End If

                If Not (IsToBePrinted = "") Then .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                If (gQBAU) Or (gQBCA) Or (gQBUK) Then
                    If Not (IsTaxIncluded = "") And Not (IsTaxIncluded = "0") And Not (IsTaxIncluded = "False") Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If
                ' The sales tax code reference uses the same ListID-over-FullName rule.
                If Not (SalesTaxCodeRef_ListID = "" And SalesTaxCodeRef_FullName = "") Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If Not (SalesTaxCodeRef_ListID = "") Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If Not (SalesTaxCodeRef_FullName = "") And (SalesTaxCodeRef_ListID = "") Then

                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("SalesTaxCodeRef")
                End If

                ' A non-numeric ExchangeRate throws here, the same way as in the add body.
                If Not (ExchangeRate = "") Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))

                If gSortRecordsBySeqNum Then
                    SortApplyCheckToTxnAddBySeqNum()
                End If
                ' An entry with an empty TxnID is skipped, and an entry with no Amount writes
                ' TxnID alone, as in the add body.
                For Each apt As AppliedToTxnRet In appliedToTxnRetList
                    If Not (apt.TxnID = "") Then
                        .OpenAggregateOnly("ApplyCheckToTxnMod", "", "", "")
                        .CreateElement("TxnID", apt.TxnID)
                        If Not (apt.Amount = "") Then
                            .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(apt.Amount)))
                        End If
                        .EndAggregate("ApplyCheckToTxnMod")
                    End If
                Next
                If gSortRecordsBySeqNum Then
                    SortExpenseLineRetBySeqNum()
                End If
                ' Expense lines are written before item lines, matching the add body.
                For Each e As ExpenseLineRet In expenseLineRetList
                    e.BuildXml_ModRq()
                Next
                If gSortRecordsBySeqNum Then
                    SortItemLineRetBySeqNum()
                End If
                For Each e As ItemLineRet In itemLineRetList
                    e.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region
    ''' <summary>
    ''' OrderBy sorts by SeqNum ascending and keeps equal keys in their original order. The list is
    ''' then rebuilt in two passes: first the lines whose SeqNum is not -1 and whose TxnLineID is
    ''' not "-1", then the lines carrying either marker, in their sorted order. For example, SeqNums
    ''' 3, -1, 1 sort to -1, 1, 3 and come out as 1, 3, -1.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            Dim SortedList As List(Of ExpenseLineRet)
            SortedList = (From ExpenseLineRet In expenseLineRetList
                          Select ExpenseLineRet).OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList

            ' From here the field refers to a new list that the two passes fill from SortedList,
            ' which ToList made as a separate copy.
            expenseLineRetList = New List(Of ExpenseLineRet)
            For Each ExpenseLineRet As ExpenseLineRet In SortedList
                If Not (ExpenseLineRet.SeqNum = -1) And Not (ExpenseLineRet.TxnLineID = "-1") Then
                    expenseLineRetList.Add(ExpenseLineRet)
                End If
            Next
            For Each ExpenseLineRet As ExpenseLineRet In SortedList
                ' This test is the exact negation of the first pass's test, so every line lands in
                ' exactly one pass and none is lost or added twice.
                If (ExpenseLineRet.SeqNum = -1) Or (ExpenseLineRet.TxnLineID = "-1") Then
                    expenseLineRetList.Add(ExpenseLineRet)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same stable sort and two-pass layout as the expense sort, with the same -1 markers
    ''' on SeqNum and TxnLineID. For example, SeqNums 2, 5 and a line with TxnLineID "-1" and SeqNum
    ''' 1 come out as 2, 5, then the marked line.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            Dim SortedList As List(Of ItemLineRet)
            SortedList = (From ItemLineRet In itemLineRetList
                          Select ItemLineRet).OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList

            itemLineRetList = New List(Of ItemLineRet)
            For Each ItemLineRet As ItemLineRet In SortedList
                If Not (ItemLineRet.SeqNum = -1) And Not (ItemLineRet.TxnLineID = "-1") Then
                    itemLineRetList.Add(ItemLineRet)
                End If
            Next
            For Each ItemLineRet As ItemLineRet In SortedList
                If (ItemLineRet.SeqNum = -1) Or (ItemLineRet.TxnLineID = "-1") Then
                    itemLineRetList.Add(ItemLineRet)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Both builders use this sort, whose ordering matches the line sorts. Only SeqNum -1 moves an
    ''' entry to the end, because TxnLineID is not tested for applied transactions.
    ''' </summary>
    Private Sub SortApplyCheckToTxnAddBySeqNum()
        Try
            Dim SortedList As List(Of AppliedToTxnRet)
            SortedList = (From AppliedToTxnRet In appliedToTxnRetList
                          Select AppliedToTxnRet).OrderBy(Function(AppliedToTxnRet) AppliedToTxnRet.SeqNum).ToList

            appliedToTxnRetList = New List(Of AppliedToTxnRet)
            For Each AppliedToTxnRet As AppliedToTxnRet In SortedList
                If Not (AppliedToTxnRet.SeqNum = -1) Then
                    appliedToTxnRetList.Add(AppliedToTxnRet)
                End If
            Next
            For Each AppliedToTxnRet As AppliedToTxnRet In SortedList
                ' Entries with SeqNum -1 are appended after the others, keeping their relative
                ' order from the stable sort.
                If (AppliedToTxnRet.SeqNum = -1) Then
                    appliedToTxnRetList.Add(AppliedToTxnRet)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortApplyCheckToTxnAddBySeqNum. Check: " & gIDKEYUpdating, gMyName, False)
            NewError("Check", "SortApplyCheckToTxnAddBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
