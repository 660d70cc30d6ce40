' Models one credit card charge transaction as string header fields plus lists of expense, item
' and item-group lines, and turns it into XML request elements for adding or modifying it.
' SetDataFromDB fills the fields from a row and sets the shared gIDKEYUpdating, which every later
' error log uses to name this record. The CheckBeforeSend methods return an empty string when the
' required fields are present and error text otherwise. The BuildXml methods write the header
' elements into the shared gXmlBuilder in a fixed order and then have each expense and item line
' write its own elements, optionally sorting the lines by SeqNum first. Every method catches its
' own exceptions, logs them through glog and NewError, and returns or swallows them rather than
' rethrowing.
Imports System.Data.SqlClient
Imports SDKCore10.Module_SDKCore

Public Class CreditCardCharge

    ''' <summary>
    ''' Each line object writes its own elements into the shared builder when BuildXml_AddRq or
    ''' BuildXml_ModRq loops over this list.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)

    Public itemLineRetList As New List(Of ItemLineRet)

    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Every header value is kept as a string that defaults to empty; the builders treat an empty
    ''' string as "not set" and emit no element for it.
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
    Public Operation As String = ""

    ''' <summary>
    ''' The row is late-bound as Object, so a missing column raises an exception at run time, which
    ''' is caught below. Each DBNull becomes an empty string, and other values are assigned straight
    ''' to the string fields. If a read fails part way, fields read earlier keep their new values
    ''' and later ones keep whatever they held before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        'Even though we use sql to bring in data, we still pass in data reader to make code more portable.
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' Set right after TxnID so that any error raised later for this record, here or in the
            ' other methods, is logged against this TxnID.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If
            If IsDBNull(dr("AccountRef_ListID")) Then
                AccountRef_ListID = ""
            Else
                AccountRef_ListID = dr("AccountRef_ListID")
            End If
            If IsDBNull(dr("AccountRef_FullName")) Then
                AccountRef_FullName = ""
            Else
                AccountRef_FullName = dr("AccountRef_FullName")
            End If
            If IsDBNull(dr("PayeeEntityRef_ListID")) Then
                PayeeEntityRef_ListID = ""
            Else
                PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID")
            End If
            If IsDBNull(dr("PayeeEntityRef_FullName")) Then
                PayeeEntityRef_FullName = ""
            Else
                PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName")
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr("Amount")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If
            If IsDBNull(dr("ExchangeRate")) Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If
            If IsDBNull(dr("AmountInHomeCurrency")) Then
                AmountInHomeCurrency = ""
            Else
                AmountInHomeCurrency = dr("AmountInHomeCurrency")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If
            If IsDBNull(dr("IsTaxIncluded")) Then
                IsTaxIncluded = ""
            Else
                IsTaxIncluded = dr("IsTaxIncluded")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Stored lower-cased, so a value of "ADD" is kept as "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try

    End Sub

    ''' <summary>
    ''' The account is the only header value required for an add; either its ListID or its FullName
    ''' is enough. Returns an empty string when valid.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sError As String = ""

            If AccountRef_ListID = "" And AccountRef_FullName = "" Then
                sError = sError & "To add a CreditCardCharge, you need to enter an account ListID or FullName."
            End If

            Return sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Both checks run, so when TxnID and EditSequence are both empty the two messages are joined
    ''' with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sError As String = ""

            If TxnID = "" Then
                sError = sError & "To update a CreditCardCharge record, you have to provide a valid TxnID."
            End If
            If EditSequence = "" Then
                sError = sError & "To update a CreditCardCharge record, you have to provide a valid EditSequence."
            End If

            Return sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)

            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Writes only the inner elements; the enclosing request aggregates appear here just as
    ''' comments and are not opened or closed. Elements come out in the order of the If blocks
    ''' below, so reordering them changes the XML. Returns an empty string on success and the
    ''' exception message on failure, and any elements written before the failure stay in the
    ''' builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' xb refers to the global builder, so everything written here goes into the request
            ' that gXmlBuilder is holding.
            Dim xb As XMLBLDR = gXmlBuilder

            '<CreditCardChargeAddRq>

            '<CreditCardChargeAdd>

            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                xb.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then
                    xb.CreateElement("ListID", AccountRef_ListID)
                End If
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then
                    xb.CreateElement("FullName", AccountRef_FullName)
                End If
                xb.EndAggregate("AccountRef")
            End If
            '<!-- may occur zero or one times -->
            If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                xb.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then
                    xb.CreateElement("ListID", PayeeEntityRef_ListID)
                End If
                If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then
                    xb.CreateElement("FullName", PayeeEntityRef_FullName)
                End If
                xb.EndAggregate("PayeeEntityRef")
            End If
            '<!-- may occur zero or one times -->
            If TxnDate <> "" Then
                ' QBFormatDate is called twice. If it returns an empty string for a date it cannot
                ' format, no TxnDate element is written.
                If xb.QBFormatDate(TxnDate) <> "" Then
                    xb.CreateElement("TxnDate", xb.QBFormatDate(TxnDate))
                End If
            End If
            '<!-- may occur zero or one times -->
            If RefNumber <> "" Then
                xb.CreateElement("RefNumber", RefNumber)
            End If
            '<!-- may occur zero or one times -->
            If Memo <> "" Then
                xb.CreateElement("Memo", Memo)
            End If
            '<!-- may occur zero or one times -->
            If gQBAU = True Or gQBCA = True Or gQBUK = True Then
                If IsTaxIncluded <> "" Then
                    xb.CreateElement("IsTaxIncluded", xb.QBFormatBoolean(IsTaxIncluded))
                End If
            End If
            '<!-- may occur zero or one times -->
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xb.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then
                    xb.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                    xb.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If
                xb.EndAggregate("SalesTaxCodeRef")
            End If
            '<!-- may occur zero or one times -->
            If ExchangeRate <> "" Then
                ' Decimal.Parse throws on text that is not a number. The exception is caught
                ' below, so the method returns its message and the line elements are never
                ' written.
                xb.CreateElement("ExchangeRate", xb.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If
            '<!-- may occur zero or one times -->
            If ExternalGUID <> "" Then
                xb.CreateElement("ExternalGUID", ExternalGUID)
            End If
            '<!-- may occur zero or more times -->

            If gSortRecordsBySeqNum = True Then
                SortExpenseLineRetBySeqNum()
            End If

            For Each line In expenseLineRetList
                line.BuildXml_AddRq()
            Next

            If gSortRecordsBySeqNum = True Then
                SortItemLineRetBySeqNum()
            End If

            For Each line In itemLineRetList
                line.BuildXml_AddRq()
            Next


            ' This clears only the local reference; gXmlBuilder itself and its contents are left
            ' unchanged.
            xb = Nothing

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)

            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Follows the same element order and ListID-over-FullName rule as BuildXml_AddRq, but begins
    ''' with TxnID and EditSequence and writes no ExternalGUID. Each line writes its modify form.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim xb As XMLBLDR = gXmlBuilder

            '<CreditCardChargeModRq>


            '<CreditCardChargeMod>

            If TxnID <> "" Then
                xb.CreateElement("TxnID", TxnID)
            End If
            '<!-- may occur zero or one times -->
            If EditSequence <> "" Then
                xb.CreateElement("EditSequence", EditSequence)
            End If
            '<!-- may occur zero or one times -->
            If AccountRef_ListID <> "" Or AccountRef_FullName <> "" Then
                xb.OpenAggregateOnly("AccountRef", "", "", "")
                If AccountRef_ListID <> "" Then
                    xb.CreateElement("ListID", AccountRef_ListID)
                End If
                If AccountRef_FullName <> "" And AccountRef_ListID = "" Then
                    xb.CreateElement("FullName", AccountRef_FullName)
                End If
                xb.EndAggregate("AccountRef")
            End If
            '<!-- may occur zero or one times -->
            If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                xb.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then
                    xb.CreateElement("ListID", PayeeEntityRef_ListID)
                End If
                If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then
                    xb.CreateElement("FullName", PayeeEntityRef_FullName)
                End If
                xb.EndAggregate("PayeeEntityRef")
            End If
            '<!-- may occur zero or one times -->
            If TxnDate <> "" Then
                If xb.QBFormatDate(TxnDate) <> "" Then
                    xb.CreateElement("TxnDate", xb.QBFormatDate(TxnDate))
                End If
            End If
            '<!-- may occur zero or one times -->
            If RefNumber <> "" Then
                xb.CreateElement("RefNumber", RefNumber)
            End If
            '<!-- may occur zero or one times -->
            If Memo <> "" Then
                xb.CreateElement("Memo", Memo)
            End If
            '<!-- may occur zero or one times -->
            If gQBAU = True Or gQBCA = True Or gQBUK = True Then
                If IsTaxIncluded <> "" Then
                    xb.CreateElement("IsTaxIncluded", xb.QBFormatBoolean(IsTaxIncluded))
                End If
            End If
            '<!-- may occur zero or one times -->
            If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                xb.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                If SalesTaxCodeRef_ListID <> "" Then
                    xb.CreateElement("ListID", SalesTaxCodeRef_ListID)
                End If
                If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                    xb.CreateElement("FullName", SalesTaxCodeRef_FullName)
                End If
                xb.EndAggregate("SalesTaxCodeRef")
            End If
            '<!-- may occur zero or one times -->
            If ExchangeRate <> "" Then
                ' As in the add request, a non-numeric ExchangeRate throws here, and the lines
                ' that follow are skipped.
                xb.CreateElement("ExchangeRate", xb.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If
            '<!-- may occur zero or more times -->

            If gSortRecordsBySeqNum = True Then
                SortExpenseLineRetBySeqNum()
            End If

            For Each line In expenseLineRetList
                line.BuildXml_ModRq()
            Next

            If gSortRecordsBySeqNum = True Then
                SortItemLineRetBySeqNum()
            End If

            For Each line In itemLineRetList
                line.BuildXml_ModRq()
            Next


            xb = Nothing

            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Sorts by SeqNum in ascending order, then rebuilds the list in two passes. Lines with a real
    ''' SeqNum and TxnLineID come first, in SeqNum order. Lines whose SeqNum is -1 or whose
    ''' TxnLineID is "-1" come last, in the order they had after the sort. For example, SeqNums 3,
    ''' -1, 1 sort to -1, 1, 3 and end up as 1, 3, -1.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            Dim listInSeqOrder As List(Of ExpenseLineRet)
            listInSeqOrder = (From ExpenseLineRet In expenseLineRetList Order By ExpenseLineRet.SeqNum).ToList
            ' The field is pointed at a new list, so any other reference to the old list keeps the
            ' old order.
            expenseLineRetList = New List(Of ExpenseLineRet)
            For Each Line In listInSeqOrder
                'add all the elements with Seqnum <> -1 first in seqnum order.
                If Line.SeqNum <> -1 And Line.TxnLineID <> "-1" Then
                    expenseLineRetList.Add(Line)
                End If
            Next
            For Each Line In listInSeqOrder
                'add the manually added lines now.
                If Line.SeqNum = -1 Or Line.TxnLineID = "-1" Then
                    expenseLineRetList.Add(Line)
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same two-pass ordering as SortExpenseLineRetBySeqNum for item lines. Lines with a
    ''' SeqNum of -1 or a TxnLineID of "-1" are moved to the end after the sequenced ones, and the
    ''' field is replaced with a new list.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            Dim listInSeqOrder As List(Of ItemLineRet)
            listInSeqOrder = (From ItemLineRet In itemLineRetList Order By ItemLineRet.SeqNum).ToList
            itemLineRetList = New List(Of ItemLineRet)
            For Each Line In listInSeqOrder
                'add all the elements with Seqnum <> -1 first in seqnum order.
                If Line.SeqNum <> -1 And Line.TxnLineID <> "-1" Then
                    itemLineRetList.Add(Line)
                End If
            Next
            For Each Line In listInSeqOrder
                'add the manually added lines now.
                If Line.SeqNum = -1 Or Line.TxnLineID = "-1" Then
                    itemLineRetList.Add(Line)
                End If
            Next

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. CreditCardCharge: " & gIDKEYUpdating, gMyName, False)
            NewError("CreditCardCharge", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
