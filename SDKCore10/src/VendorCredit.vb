' Holds one vendor credit transaction as plain strings, fills it from a database row, checks it,
' and writes its add or modify request body into the shared gXmlBuilder. SetDataFromDB loads the
' header fields and sets gIDKEYUpdating, the key every method in the class uses when it logs an
' error. The CheckBeforeSend methods return an empty string when nothing required is missing. The
' BuildXml methods write header elements in a fixed order, then hand each expense line and each
' item line to that line's own builder. Every method catches its own exceptions, logs them through
' glog and NewError, and does not rethrow.
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports SDKDB10
Imports System.Data.OleDb
Imports LSSchedulerServerController
Imports Enumerations
Imports SDKCore10.Module_SDKCore

Public Class VendorCredit

    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' The check and build methods walk the expense and item line lists. The two Sort methods
    ''' replace these list objects with new ones instead of reordering them in place, so a reference
    ''' to the old list held elsewhere keeps the old order.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Every header value is a string, and an empty string means "not set". The builders skip every
    ''' empty field, so a field can never be sent as an explicit blank value.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public APAccountRef_ListID As String = ""
    Public APAccountRef_FullName As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public TxnDate As String = ""
    Public CreditAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public CreditAmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public OpenAmount As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""


    ''' <summary>
    ''' dr is late-bound, and each column is read by name. If a column is missing or a value can't
    ''' convert to String, the exception stops the load. Fields read before that column keep their
    ''' new values, and later fields keep whatever the object held before, so the object can end up
    ''' mixing two records.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) = True Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' gIDKEYUpdating is set right after TxnID so that a failure on any later column is
            ' logged under this record's key. A failure while reading TxnID itself is still logged
            ' under the key of the previously loaded record.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) = True Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If
            If IsDBNull(dr("TimeModified")) = True Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If
            If IsDBNull(dr("EditSequence")) = True Then
                EditSequence = ""
            Else
                EditSequence = dr("EditSequence")
            End If
            If IsDBNull(dr("TxnNumber")) = True Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If
            If IsDBNull(dr("VendorRef_ListID")) = True Then
                VendorRef_ListID = ""
            Else
                VendorRef_ListID = dr("VendorRef_ListID")
            End If
            If IsDBNull(dr("VendorRef_FullName")) = True Then
                VendorRef_FullName = ""
            Else
                VendorRef_FullName = dr("VendorRef_FullName")
            End If
            If IsDBNull(dr("APAccountRef_ListID")) = True Then
                APAccountRef_ListID = ""
            Else
                APAccountRef_ListID = dr("APAccountRef_ListID")
            End If
            If IsDBNull(dr("APAccountRef_FullName")) = True Then
                APAccountRef_FullName = ""
            Else
                APAccountRef_FullName = dr("APAccountRef_FullName")
            End If
            If IsDBNull(dr("IsTaxIncluded")) = True Then
                IsTaxIncluded = ""
            Else
                IsTaxIncluded = dr("IsTaxIncluded")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) = True Then
                SalesTaxCodeRef_ListID = ""
            Else
                SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            End If
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) = True Then
                SalesTaxCodeRef_FullName = ""
            Else
                SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            End If
            If IsDBNull(dr("TxnDate")) = True Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If
            If IsDBNull(dr("CreditAmount")) = True Then
                CreditAmount = ""
            Else
                CreditAmount = dr("CreditAmount")
            End If
            If IsDBNull(dr("CurrencyRef_ListID")) = True Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If
            If IsDBNull(dr("CurrencyRef_FullName")) = True Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If
            If IsDBNull(dr("ExchangeRate")) = True Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If
            If IsDBNull(dr("CreditAmountInHomeCurrency")) = True Then
                CreditAmountInHomeCurrency = ""
            Else
                CreditAmountInHomeCurrency = dr("CreditAmountInHomeCurrency")
            End If
            If IsDBNull(dr("RefNumber")) = True Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("Memo")) = True Then
                Memo = ""
            Else
                Memo = dr("Memo")
            End If
            If IsDBNull(dr("OpenAmount")) = True Then
                OpenAmount = ""
            Else
                OpenAmount = dr("OpenAmount")
            End If
            If IsDBNull(dr("ExternalGUID")) = True Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If
            If IsDBNull(dr("UserData")) = True Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If
            If IsDBNull(dr("Operation")) = True Then
                Operation = ""
            Else
                ' Operation is the only field that is normalized; a value of "ADD" is stored as
                ' "add".
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' The error is recorded but not passed back, so the caller has no return value to tell
            ' that the load was incomplete.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' An empty result means the record can be added. Either vendor identifier is enough: an empty
    ''' ListID with FullName "ABC" passes. If an exception occurs, its message is returned, so any
    ''' non-empty string means "don't send".
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim errormessage As String = ""

            If VendorRef_ListID = "" And VendorRef_FullName = "" Then
                errormessage = errormessage & "To add a VendorCredit, you need to enter a vendor ListID or FullName."
            End If
            Return errormessage
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The TxnID and EditSequence checks are independent, so both messages can be joined with no
    ''' separator between them. The same errormessage value is then passed to each expense line's
    ''' and each item line's own ModRq check.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim errormessage As String = ""

            If TxnID = "" Then errormessage = errormessage & "To update a VendorCredit record, you have to provide a valid TxnID."
            If EditSequence = "" Then errormessage = errormessage & "To update a VendorCredit record, you have to provide a valid EditSequence."

            For Each expenseLine In expenseLineRetList
                expenseLine.CheckBeforeSend_ModRq(errormessage)
            Next
            For Each itemLine In itemLineRetList
                itemLine.CheckBeforeSend_ModRq(errormessage)
            Next

            Return errormessage
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" on success, or the exception message on failure. Elements written before a
    ''' failure stay in gXmlBuilder, because nothing here removes them.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' A ListID takes precedence over a FullName. With ListID "80000001-1" and FullName
                ' "ABC", only the ListID element is written. The FullName is written only when the
                ' ListID is empty. The AP account and sales tax code refs below follow the same
                ' rule.
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef", "", "", "")
                    If VendorRef_ListID <> "" Then
                        .CreateElement("ListID", VendorRef_ListID)
                    End If
                    If VendorRef_FullName <> "" And VendorRef_ListID = "" Then
                        .CreateElement("FullName", VendorRef_FullName)
                    End If
                    .EndAggregate("VendorRef")
                End If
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
                ' When QBFormatDate returns an empty string for the stored date, no TxnDate
                ' element is written and no error is raised.
                If TxnDate <> "" Then
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If
                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If
                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
                ' IsTaxIncluded is written only when one of the regional flags gQBAU, gQBCA or
                ' gQBUK is set. Otherwise the value is ignored even if it is filled in.
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then
                        .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                    End If
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If ExchangeRate <> "" Then
                    ' Decimal.Parse reads the string with the current culture's number format. A
                    ' value such as "abc" throws, the catch below returns the message, and no
                    ' expense or item lines are written.
                    .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' ExternalGUID is written only by the add request; BuildXml_ModRq does not send
                ' it.
                If ExternalGUID <> "" Then
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If

                ' ExpenseLineAdd
                If gSortRecordsBySeqNum = True Then
                    SortExpenseLineRetBySeqNum()
                End If
                ' Lines come after every header element, with all expense lines before all item
                ' lines. They are sorted first only when gSortRecordsBySeqNum is True; otherwise
                ' they keep their list order.
                For Each expenseLine In expenseLineRetList
                    expenseLine.BuildXml_AddRq()
                Next
                If gSortRecordsBySeqNum = True Then
                    SortItemLineRetBySeqNum()
                End If
                For Each itemLine In itemLineRetList
                    itemLine.BuildXml_AddRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Starts with TxnID and EditSequence, then writes the same header fields in the same order as
    ''' the add request, except ExternalGUID. Lines are written through each line's BuildXml_ModRq.
    ''' The result convention is the same as BuildXml_AddRq: "" on success, or the exception message
    ''' on failure.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If TxnID <> "" Then
                    ' An empty TxnID or EditSequence is simply left out here.
                    ' CheckBeforeSend_ModRq is where their absence is reported.
                    .CreateElement("TxnID", TxnID)
                End If
                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef", "", "", "")
                    If VendorRef_ListID <> "" Then
                        .CreateElement("ListID", VendorRef_ListID)
                    End If
                    If VendorRef_FullName <> "" And VendorRef_ListID = "" Then
                        .CreateElement("FullName", VendorRef_FullName)
                    End If
                    .EndAggregate("VendorRef")
                End If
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
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If
                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If
                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then
                        .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                    End If
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    End If
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If ExchangeRate <> "" Then
                    .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' ExpenseLineAdd
                If gSortRecordsBySeqNum = True Then
                    SortExpenseLineRetBySeqNum()
                End If
                ' The same expense-then-item order and optional sort apply as in the add request.
                For Each expenseLine In expenseLineRetList
                    expenseLine.BuildXml_ModRq()
                Next
                If gSortRecordsBySeqNum = True Then
                    SortItemLineRetBySeqNum()
                End If
                For Each itemLine In itemLineRetList
                    itemLine.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Orders lines by SeqNum in ascending order, then moves every line whose SeqNum is -1 to the
    ''' end. OrderBy is stable, so lines with equal SeqNum keep their original relative order. For
    ''' example, SeqNums 3, -1, 1, -1 become 1, 3, -1, -1, with the two -1 lines in their original
    ''' order. Negative values other than -1 are not moved and still sort to the front.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            Dim tempList As List(Of ExpenseLineRet) = New List(Of ExpenseLineRet)
            tempList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList
            expenseLineRetList = New List(Of ExpenseLineRet)
            ' The first pass keeps every line with a real sequence number, in sorted order. The
            ' second pass adds the -1 lines after them, so every line in tempList appears exactly
            ' once.
            For Each expenseLine As ExpenseLineRet In tempList
                If expenseLine.SeqNum <> -1 Then
                    expenseLineRetList.Add(expenseLine)
                End If
            Next
            For Each expenseLine As ExpenseLineRet In tempList
                If expenseLine.SeqNum = -1 Then
                    expenseLineRetList.Add(expenseLine)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "SortEstimateLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same rule to item lines: ascending by SeqNum, with every -1 line moved to the
    ''' end in its original order. For example, SeqNums -1, 2, 0 become 0, 2, -1.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            Dim tempList As List(Of ItemLineRet) = New List(Of ItemLineRet)
            tempList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList
            itemLineRetList = New List(Of ItemLineRet)
            For Each itemLine As ItemLineRet In tempList
                If itemLine.SeqNum <> -1 Then
                    itemLineRetList.Add(itemLine)
                End If
            Next
            For Each itemLine As ItemLineRet In tempList
                If itemLine.SeqNum = -1 Then
                    itemLineRetList.Add(itemLine)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: Private Sub SortItemLineRetBySeqNum(). VendorCredit: " & gIDKEYUpdating, gMyName, False)
            NewError("VendorCredit", "Private Sub SortItemLineRetBySeqNum()", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
