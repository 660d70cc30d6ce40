' Holds one credit-card bill payment as flat string fields and the list of transactions it applies
' to, and turns that data into an add request. SetDataFromDB fills the fields from a database row
' first. CheckBeforeSend_AddRq then checks the required references and returns any messages.
' BuildXml_AddRq then writes elements into the shared gXmlBuilder, optionally reordering the
' applied entries by SeqNum first. Every method logs its own exceptions and records them through
' NewError, tagged with gIDKEYUpdating, rather than rethrowing them.
Imports System.Collections.Generic

Public Class BillPaymentCreditCard

    ' BillPaymentCreditCard
    Public TxnID As String = ""                              ' Security Key. Update / Delete / CrossUpdate Ref
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public PayeeEntityRef_ListID As String = ""
    Public PayeeEntityRef_FullName As String = ""
    Public APAccountRef_ListID As String = ""
    Public APAccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public CreditCardAccountRef_ListID As String = ""
    Public CreditCardAccountRef_FullName As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ' BillPaymentCreditCard - AppliedToTxnRet
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)

    ''' <summary>
    ''' dr is late-bound, so each column name must exist in the row or an exception is raised. Null
    ''' columns become "", and other values are converted implicitly to String.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' BillPaymentCreditCard
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr.Item("TxnID")
            End If
            ' Set right after TxnID is read so that any later error log from this object names
            ' this transaction.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then
                TimeCreated = ""
            Else
                TimeCreated = dr.Item("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr.Item("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr.Item("EditSequence")
            End If
            If IsDBNull(dr("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr.Item("TxnNumber")
            End If
            If IsDBNull(dr("PayeeEntityRef_ListID")) Then
                PayeeEntityRef_ListID = ""
            Else
                PayeeEntityRef_ListID = dr.Item("PayeeEntityRef_ListID")
            End If
            If IsDBNull(dr("PayeeEntityRef_FullName")) Then
                PayeeEntityRef_FullName = ""
            Else
                PayeeEntityRef_FullName = dr.Item("PayeeEntityRef_FullName")
            End If
            If IsDBNull(dr("APAccountRef_ListID")) Then
                APAccountRef_ListID = ""
            Else
                APAccountRef_ListID = dr.Item("APAccountRef_ListID")
            End If
            If IsDBNull(dr("APAccountRef_FullName")) Then
                APAccountRef_FullName = ""
            Else
                APAccountRef_FullName = dr.Item("APAccountRef_FullName")
            End If
            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr.Item("TxnDate")
            End If
            If IsDBNull(dr("CreditCardAccountRef_ListID")) Then
                CreditCardAccountRef_ListID = ""
            Else
                CreditCardAccountRef_ListID = dr.Item("CreditCardAccountRef_ListID")
            End If
            If IsDBNull(dr("CreditCardAccountRef_FullName")) Then
                CreditCardAccountRef_FullName = ""
            Else
                CreditCardAccountRef_FullName = dr.Item("CreditCardAccountRef_FullName")
            End If
            If IsDBNull(dr("Amount")) Then
                Amount = ""
            Else
                Amount = dr.Item("Amount")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr.Item("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr.Item("CurrencyRef_FullName")
            End If
            If IsDBNull(dr("ExchangeRate")) Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr.Item("ExchangeRate")
            End If
            If IsDBNull(dr("AmountInHomeCurrency")) Then
                AmountInHomeCurrency = ""
            Else
                AmountInHomeCurrency = dr.Item("AmountInHomeCurrency")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr.Item("RefNumber")
            End If
            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr.Item("Memo")
            End If
            If IsDBNull(dr("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr.Item("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If
            If IsDBNull(dr("Operation")) Then
                Operation = ""
            Else
                ' Operation is stored lowercased, so comparisons against it elsewhere should use
                ' lowercase text.
                Operation = LCase(dr.Item("Operation"))
            End If

        Catch ex As Exception
            ' The exception is logged, not rethrown. Fields read before the failing column keep
            ' their new values, and the rest keep whatever they held before.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the payment may be added. Otherwise it returns the failure messages
    ''' concatenated with no separator, or an exception message.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim s As String = ""

            ' PayeeEntityRef
            If PayeeEntityRef_ListID = "" And PayeeEntityRef_FullName = "" Then s &= "To add a BillPaymentCreditCard, you need to enter a PayeeEntityRef ListID or FullName."

            ' CreditCardAccountRef
            If CreditCardAccountRef_ListID = "" And CreditCardAccountRef_FullName = "" Then s &= "To add a BillPaymentCreditCard, you need to enter a CreditCardAccountRef ListID or FullName."

            ' BillPaymentCreditCard - AppliedToTxnRet
            If appliedToTxnRetList.Count = 0 Then s &= "To add a BillPaymentCreditCard, you need to enter at least one AppliedToTxn."
            ' s is handed to each entry's own check, so entry-level messages can join the ones
            ' above.
            For Each txnRet As AppliedToTxnRet In appliedToTxnRetList
                txnRet.CheckBeforeSend_AddRq(s)
            Next

            ' A non-empty result means the caller should not build or send the request.
            Return s
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is returned so that callers treating a non-empty string as
            ' failure stop here.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends elements to the shared builder in a fixed order, which is the order they appear in
    ''' the request. Returns "" on success or the exception message on failure.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' BillPaymentCreditCard 
                ' PayeeEntityRef
                If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                    ' For each reference, ListID wins when both values are set. For example,
                    ' ListID "80000001" with FullName "Visa" writes only the ListID element.
                    .OpenAggregateOnly("PayeeEntityRef", "", "", "")
                    If PayeeEntityRef_ListID <> "" Then
                        .CreateElement("ListID", PayeeEntityRef_ListID)
                    End If
                    If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then
                        .CreateElement("FullName", PayeeEntityRef_FullName)
                    End If
                    .EndAggregate("PayeeEntityRef")
                End If
                ' APAccountRef
                If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("APAccountRef", "", "", "")
                    If APAccountRef_ListID <> "" Then
                        .CreateElement("ListID", APAccountRef_ListID)
                    End If
                    If APAccountRef_FullName <> "" And APAccountRef_ListID = "" Then
                        .CreateElement("FullName", APAccountRef_FullName)
                    End If
                    .EndAggregate("APAccountRef")
                End If
                If TxnDate <> "" Then
                    ' A date that QBFormatDate returns as "" is dropped silently rather than
                    ' written as an empty element.
                    If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                End If
                ' CreditCardAccountRef
                If CreditCardAccountRef_ListID <> "" Or CreditCardAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("CreditCardAccountRef", "", "", "")
                    If CreditCardAccountRef_ListID <> "" Then
                        .CreateElement("ListID", CreditCardAccountRef_ListID)
                    End If
                    If CreditCardAccountRef_FullName <> "" And CreditCardAccountRef_ListID = "" Then
                        .CreateElement("FullName", CreditCardAccountRef_FullName)
                    End If
                    .EndAggregate("CreditCardAccountRef")
                End If
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If Memo <> "" Then .CreateElement("Memo", Memo)
                ' Decimal.Parse uses the current culture and throws on non-numeric text. That
                ' lands in the Catch below and returns the message, with earlier elements already
                ' written to the builder.
                If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatPrice(Decimal.Parse(ExchangeRate)))
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)

                ' BillPaymentCreditCard - AppliedToTxnRet
                If gSortRecordsBySeqNum Then SortAppliedToTxnRetBySeqNum()
                For Each txnRet As AppliedToTxnRet In appliedToTxnRetList
                    txnRet.BuildXml_AddRq()
                Next

            End With
            ' Success is signalled by an empty string, matching CheckBeforeSend_AddRq.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Orders entries by SeqNum but moves those with SeqNum -1 to the end. For example, SeqNums 3,
    ''' -1, 1, -1 become 1, 3, -1, -1. The two -1 entries keep their original relative order because
    ''' OrderBy is stable.
    ''' </summary>
    Private Sub SortAppliedToTxnRetBySeqNum()
        Try
            ' Do not remove this function.
            ' Example: 
            ' 1: when SeqNum = -1, new item added.
            ' 2: Item is inserted to the middle of the list. Must be numbered in order.
            ' Note: New records added in the middle or at the beginning of an ordered record, never disrupt the list.
            Dim xml_list As New List(Of AppliedToTxnRet)

            ' Order by first so we can add the records ordered.
            xml_list = appliedToTxnRetList.OrderBy(Function(AppliedToTxnRet) AppliedToTxnRet.SeqNum).ToList()
            ' The field is replaced with a new list rather than cleared. Any other reference to
            ' the old list keeps the old order.
            appliedToTxnRetList = New List(Of AppliedToTxnRet)

            ' First add the records that already have a SeqNum
            For Each txnRet As AppliedToTxnRet In xml_list
                ' The first pass takes the numbered entries, which are already in ascending order.
                If txnRet.SeqNum <> -1 Then appliedToTxnRetList.Add(txnRet)
            Next

            ' Then add records where the SeqNum = -1
            For Each txnRet As AppliedToTxnRet In xml_list
                ' The second pass appends the unnumbered entries after all numbered ones.
                If txnRet.SeqNum = -1 Then appliedToTxnRetList.Add(txnRet)
            Next

        Catch ex As Exception
            ' On failure, appliedToTxnRetList may already be the new, partly filled list.
            ' BuildXml_AddRq would then write only the entries copied so far.
            glog.LogEntry(gError, ex.Message & ". Method: SortAppliedToTxnRetBySeqNum. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "SortAppliedToTxnRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
