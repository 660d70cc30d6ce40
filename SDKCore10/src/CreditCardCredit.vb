' Holds one credit card credit transaction as string fields and writes it out as XML request
' content. SetDataFromDB fills the fields from a database row, and the CheckBeforeSend functions
' then validate them. The BuildXml functions append header elements to the shared gXmlBuilder,
' followed by the expense lines and then the item lines. The global gIDKEYUpdating is set from
' TxnID during loading so that later error entries name the record. Every function reports failure
' by logging it and returning the exception message, and returns an empty string on success.
Imports System.Xml


Public Class CreditCardCredit

    ''' <summary>
    ''' Child line collections; the BuildXml functions emit the expense and item lines after the
    ''' header elements, each line writing itself through its own BuildXml call.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Header values are all kept as strings, and an empty string means "not set", so the builders
    ''' skip that element entirely.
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
    Public TxnDate As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""

    ''' <summary>
    ''' Filled from the row's Operation column in lowercase, so a stored "ADD" becomes "add".
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies each column into the matching field, turning DBNull into an empty string; a missing
    ''' column or a failed conversion throws, and the exception is logged rather than propagated,
    ''' leaving later fields at their previous values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set immediately after TxnID so any error logged from here on, in this or the other
            ' methods, carries this transaction's ID.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("AccountRef_ListID")) Then AccountRef_ListID = "" Else AccountRef_ListID = dr("AccountRef_ListID")
            If IsDBNull(dr("AccountRef_FullName")) Then AccountRef_FullName = "" Else AccountRef_FullName = dr("AccountRef_FullName")
            If IsDBNull(dr("PayeeEntityRef_ListID")) Then PayeeEntityRef_ListID = "" Else PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID")
            If IsDBNull(dr("PayeeEntityRef_FullName")) Then PayeeEntityRef_FullName = "" Else PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("AmountInHomeCurrency")) Then AmountInHomeCurrency = "" Else AmountInHomeCurrency = dr("AmountInHomeCurrency")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("IsTaxIncluded")) Then IsTaxIncluded = "" Else IsTaxIncluded = dr("IsTaxIncluded")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditCardCredit: gIDKEYUpdating" & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#Region "QuickBooks XML methods"
    ''' <summary>
    ''' Returns an empty string when the record can be added, otherwise the concatenated problem
    ''' messages; an account given by either ListID or FullName is the only requirement checked.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim res As String = ""
            If AccountRef_ListID = "" And AccountRef_FullName = "" Then res &= "To add a CreditCardCredit, you need to enter an account ListID or FullName."
            Return res
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Both checks run independently, so a record missing TxnID and EditSequence gets the two
    ''' messages joined with no separator between them.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim res As String = ""
            If TxnID = "" Then res &= "To update a CreditCardCredit record, you have to provide a valid TxnID."
            If EditSequence = "" Then res &= "To update a CreditCardCredit record, you have to provide a valid EditSequence."
            Return res
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends the add-request body to the shared builder in a fixed element order; the caller must
    ''' open and close the enclosing request around this call, since only the inner elements are
    ''' written here.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim x As XMLBLDR = gXmlBuilder


            ' A reference aggregate is written when either identifier is set, but ListID wins:
            ' with ListID "A" and FullName "B" only ListID "A" is emitted, and FullName appears
            ' only when ListID is empty.
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                x.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then x.CreateElement("ListID", AccountRef_ListID)
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then x.CreateElement("FullName", AccountRef_FullName)
                x.EndAggregate("AccountRef")
            End If

            If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                x.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then x.CreateElement("ListID", PayeeEntityRef_ListID)
                If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then x.CreateElement("FullName", PayeeEntityRef_FullName)
                x.EndAggregate("PayeeEntityRef")
            End If

            If TxnDate <> "" Then
                ' QBFormatDate is called twice; the element is written only when the formatted
                ' result is non-empty, so a date it cannot format is silently dropped.
                If x.QBFormatDate(TxnDate) <> "" Then x.CreateElement("TxnDate", x.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then x.CreateElement("RefNumber", RefNumber)
            If Memo <> "" Then x.CreateElement("Memo", Memo)

            ' IsTaxIncluded is emitted only when one of the three regional flags is set; otherwise
            ' the field is ignored even if filled.
            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then x.CreateElement("IsTaxIncluded", x.QBFormatBoolean(IsTaxIncluded))
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                x.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then x.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then x.CreateElement("FullName", SalesTaxCodeRef_FullName)
                x.EndAggregate("SalesTaxCodeRef")
            End If

            ' Decimal.Parse uses the current culture and throws on text such as "abc", which lands
            ' in the Catch and makes the function return the exception message after earlier
            ' elements have already been written.
            If ExchangeRate <> "" Then x.CreateElement("ExchangeRate", x.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            If ExternalGUID <> "" Then x.CreateElement("ExternalGUID", ExternalGUID)

            ' Sorting happens just before the lines are written so their output order follows
            ' SeqNum; without the flag, lines keep their load order.
            If gSortRecordsBySeqNum Then SortExpenseLineRetBySeqNum()

            For Each po As ExpenseLineRet In expenseLineRetList
                po.BuildXml_AddRq()
            Next

            If gSortRecordsBySeqNum Then SortItemLineRetBySeqNum()

            For Each itm As ItemLineRet In itemLineRetList
                itm.BuildXml_AddRq()
            Next

            ' Clears only the local reference; the global builder keeps the appended content for
            ' the caller.
            x = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Same element order as the add request, but it starts with TxnID and EditSequence and does
    ''' not emit ExternalGUID; each line is written with its own modify builder.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim x As XMLBLDR = gXmlBuilder

            If TxnID <> "" Then x.CreateElement("TxnID", TxnID)
            If EditSequence <> "" Then x.CreateElement("EditSequence", EditSequence)

            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                x.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then x.CreateElement("ListID", AccountRef_ListID)
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then x.CreateElement("FullName", AccountRef_FullName)
                x.EndAggregate("AccountRef")
            End If

            If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                x.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then x.CreateElement("ListID", PayeeEntityRef_ListID)
                If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then x.CreateElement("FullName", PayeeEntityRef_FullName)
                x.EndAggregate("PayeeEntityRef")
            End If

            If TxnDate <> "" Then
                If x.QBFormatDate(TxnDate) <> "" Then x.CreateElement("TxnDate", x.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then x.CreateElement("RefNumber", RefNumber)
            If Memo <> "" Then x.CreateElement("Memo", Memo)

            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then x.CreateElement("IsTaxIncluded", x.QBFormatBoolean(IsTaxIncluded))
            End If

            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                x.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then x.CreateElement("ListID", SalesTaxCodeRef_ListID)
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then x.CreateElement("FullName", SalesTaxCodeRef_FullName)
                x.EndAggregate("SalesTaxCodeRef")
            End If

            ' As in the add request, a non-numeric ExchangeRate throws here and the partial output
            ' already appended stays in the builder.
            If ExchangeRate <> "" Then x.CreateElement("ExchangeRate", x.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

            If gSortRecordsBySeqNum Then SortExpenseLineRetBySeqNum()

            For Each po As ExpenseLineRet In expenseLineRetList
                po.BuildXml_ModRq()
            Next


            If gSortRecordsBySeqNum Then SortItemLineRetBySeqNum()

            For Each itm As ItemLineRet In itemLineRetList
                itm.BuildXml_ModRq()
            Next

            x = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Rebuilds expenseLineRetList as a new list: lines ordered by SeqNum first, then every line
    ''' whose SeqNum is -1 or whose TxnLineID is "-1", keeping their relative order.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            Dim sortedList As List(Of ExpenseLineRet)
            ' OrderBy is a stable sort, so lines with equal SeqNum keep their original order; for
            ' example SeqNums 3, -1, 1 sort to -1, 1, 3.
            sortedList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList
            expenseLineRetList = New List(Of ExpenseLineRet)
            For Each itm In sortedList
                If itm.SeqNum <> -1 And itm.TxnLineID <> "-1" Then expenseLineRetList.Add(itm)
            Next

            ' The second pass appends the excluded lines at the end, so the example above becomes
            ' 1, 3, -1; each line lands in exactly one pass because the two conditions are exact
            ' opposites.
            For Each itm In sortedList
                If itm.SeqNum = -1 Or itm.TxnLineID = "-1" Then expenseLineRetList.Add(itm)
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Same two-pass ordering as the expense lines, applied to itemLineRetList: sorted by SeqNum,
    ''' with lines marked by SeqNum -1 or TxnLineID "-1" moved to the end.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            Dim sortedList As List(Of ItemLineRet)
            sortedList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList
            itemLineRetList = New List(Of ItemLineRet)
            For Each itm In sortedList
                If itm.SeqNum <> -1 And itm.TxnLineID <> "-1" Then itemLineRetList.Add(itm)
            Next

            For Each itm In sortedList
                If itm.SeqNum = -1 Or itm.TxnLineID = "-1" Then itemLineRetList.Add(itm)
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. CreditCardCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCredit", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
