' Holds one item receipt transaction as plain strings plus four child-line lists, filled from a
' database row by SetDataFromDB, checked by CheckBeforeSend_AddRq or CheckBeforeSend_ModRq, then
' written out through the shared gXmlBuilder by BuildXml_AddRq or BuildXml_ModRq. Every field uses
' "" to mean "not set", and the build methods test for "" to decide whether an element is written
' at all. SetDataFromDB stores TxnID in gIDKEYUpdating, and every later error message from this
' class quotes that value, so loading should come before checking and building. The XML itself
' builds up inside the shared builder; each function returns "" on success or the exception
' message on failure.
Imports System.Xml

Public Class ItemReceipt
    ''' <summary>
    ''' Child collections, created empty in the constructor so the For Each loops in the build
    ''' methods run zero times rather than failing when nothing was added.
    ''' </summary>
    Public linkedTxnList As List(Of LinkedTxn)
    Public expenseLineRetList As List(Of ExpenseLineRet)
    Public itemLineRetList As List(Of ItemLineRet)
    Public itemGroupLineRetList As List(Of ItemGroupLineRet)
    ''' <summary>
    ''' Header values are all kept as strings, whatever their column type, and "" means absent to
    ''' every check and build method below.
    ''' </summary>
    Public TxnID As String
    Public TimeCreated As String
    Public TimeModified As String
    Public EditSequence As String
    Public TxnNumber As String
    Public VendorRef_ListID As String
    Public VendorRef_FullName As String
    Public APAccountRef_ListID As String
    Public APAccountRef_FullName As String
    Public TxnDate As String
    Public TotalAmount As String
    Public CurrencyRef_ListID As String
    Public CurrencyRef_FullName As String
    Public LiabilityAccountRef_ListID As String
    Public LiabilityAccountRef_FullName As String
    Public ExchangeRate As String
    Public TotalAmountInHomeCurrency As String
    Public RefNumber As String
    Public Memo As String
    Public IsTaxIncluded As String
    Public SalesTaxCodeRef_ListID As String
    Public SalesTaxCodeRef_FullName As String
    Public CustomField1 As String
    Public CustomField2 As String
    Public CustomField3 As String
    Public CustomField4 As String
    Public CustomField5 As String
    Public CustomField6 As String
    Public CustomField7 As String
    Public CustomField8 As String
    Public CustomField9 As String
    Public CustomField10 As String
    Public CustomField11 As String
    Public CustomField12 As String
    Public CustomField13 As String
    Public CustomField14 As String
    Public CustomField15 As String
    Public ExternalGUID As String
    Public UserData As String
    ''' <summary>
    ''' Stored lower-case by SetDataFromDB; nothing in this class reads it.
    ''' </summary>
    Public Operation As String

    ''' <summary>
    ''' Starts every string at "" and every list empty, so a receipt built by hand without
    ''' SetDataFromDB passes the same "" tests as one loaded from a row with NULL columns.
    ''' </summary>
    Sub New()
        linkedTxnList = New List(Of LinkedTxn)
        expenseLineRetList = New List(Of ExpenseLineRet)
        itemLineRetList = New List(Of ItemLineRet)
        itemGroupLineRetList = New List(Of ItemGroupLineRet)
        TxnID = ""
        TimeCreated = ""
        TimeModified = ""
        EditSequence = ""
        TxnNumber = ""
        VendorRef_ListID = ""
        VendorRef_FullName = ""
        APAccountRef_ListID = ""
        APAccountRef_FullName = ""
        TxnDate = ""
        TotalAmount = ""
        CurrencyRef_ListID = ""
        CurrencyRef_FullName = ""
        LiabilityAccountRef_ListID = ""
        LiabilityAccountRef_FullName = ""
        ExchangeRate = ""
        TotalAmountInHomeCurrency = ""
        RefNumber = ""
        Memo = ""
        IsTaxIncluded = ""
        SalesTaxCodeRef_ListID = ""
        SalesTaxCodeRef_FullName = ""
        CustomField1 = ""
        CustomField2 = ""
        CustomField3 = ""
        CustomField4 = ""
        CustomField5 = ""
        CustomField6 = ""
        CustomField7 = ""
        CustomField8 = ""
        CustomField9 = ""
        CustomField10 = ""
        CustomField11 = ""
        CustomField12 = ""
        CustomField13 = ""
        CustomField14 = ""
        CustomField15 = ""
        ExternalGUID = ""
        UserData = ""
        Operation = ""
    End Sub

    ''' <summary>
    ''' Copies one row column by column, turning DBNull into "" and relying on implicit conversion
    ''' of the Object value to String, so a numeric column such as TotalAmount becomes its string
    ''' form. Any failure, such as a missing column name, jumps to the Catch, so fields after the
    ''' failing column keep their earlier values and the error is logged rather than raised to the
    ''' caller.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If

            ' Set straight after TxnID so errors from the rest of this row, and from later checks
            ' and builds, are tagged with this transaction; if reading TxnID itself fails, the
            ' previous value stays in place.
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

            If IsDBNull(dr("VendorRef_ListID")) Then
                VendorRef_ListID = ""
            Else
                VendorRef_ListID = dr("VendorRef_ListID")
            End If

            If IsDBNull(dr("VendorRef_FullName")) Then
                VendorRef_FullName = ""
            Else
                VendorRef_FullName = dr("VendorRef_FullName")
            End If

            If IsDBNull(dr("APAccountRef_ListID")) Then
                APAccountRef_ListID = ""
            Else
                APAccountRef_ListID = dr("APAccountRef_ListID")
            End If

            If IsDBNull(dr("APAccountRef_FullName")) Then
                APAccountRef_FullName = ""
            Else
                APAccountRef_FullName = dr("APAccountRef_FullName")
            End If

            If IsDBNull(dr("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr("TxnDate")
            End If

            If IsDBNull(dr("TotalAmount")) Then
                TotalAmount = ""
            Else
                TotalAmount = dr("TotalAmount")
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

            If IsDBNull(dr("LiabilityAccountRef_ListID")) Then
                LiabilityAccountRef_ListID = ""
            Else
                LiabilityAccountRef_ListID = dr("LiabilityAccountRef_ListID")
            End If

            If IsDBNull(dr("LiabilityAccountRef_FullName")) Then
                LiabilityAccountRef_FullName = ""
            Else
                LiabilityAccountRef_FullName = dr("LiabilityAccountRef_FullName")
            End If

            If IsDBNull(dr("ExchangeRate")) Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr("ExchangeRate")
            End If

            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then
                TotalAmountInHomeCurrency = ""
            Else
                TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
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

            If IsDBNull(dr("CustomField1")) Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If IsDBNull(dr("CustomField2")) Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If IsDBNull(dr("CustomField3")) Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If IsDBNull(dr("CustomField4")) Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If IsDBNull(dr("CustomField5")) Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If IsDBNull(dr("CustomField6")) Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If IsDBNull(dr("CustomField7")) Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If IsDBNull(dr("CustomField8")) Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If IsDBNull(dr("CustomField9")) Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If IsDBNull(dr("CustomField10")) Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If IsDBNull(dr("CustomField11")) Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If IsDBNull(dr("CustomField12")) Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If IsDBNull(dr("CustomField13")) Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If IsDBNull(dr("CustomField14")) Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If IsDBNull(dr("CustomField15")) Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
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
                ' Lower-cased on load, so a stored "ADD" is kept as "add".
                Operation = LCase(dr("Operation"))
            End If

            'end of getdbdata
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the receipt may be sent as an add, otherwise the reason text. Only the
    ''' vendor is required: either the ListID or the FullName is enough.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim sError As String = ""

            If VendorRef_ListID = "" And VendorRef_FullName = "" Then
                sError = sError & "To add an ItemReceipt record, you need to enter a VendorRef_ListID or VendorRef_FullName."
            End If

            ' The caller can treat a non-empty result as a refusal, whether it came from the rule
            ' above or from the exception text in the Catch.
            CheckBeforeSend_AddRq = sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            CheckBeforeSend_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs both TxnID and EditSequence. The messages are joined with no separator, so
    ''' when both are empty the result is the two sentences run together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim sError As String = ""

            If TxnID = "" Then
                sError = sError & "To update an ItemReceipt record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                sError = sError & "To update an ItemReceipt record, you have to provide a valid EditSequence."
            End If

            CheckBeforeSend_ModRq = sError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            CheckBeforeSend_ModRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the add-request body into gXmlBuilder in a fixed order: vendor, AP account, date,
    ''' reference, memo, regional tax fields, exchange rate, external GUID, links, then expense
    ''' lines and item lines. Nothing is returned as XML; "" means success. An exception stops
    ''' writing part-way, so elements already added stay in the shared builder and the message is
    ''' returned.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        'look at child objects and have them build their xml (xml fragment is expected to be returned by all builds)
        Try
            Dim xmlBldr As XMLBLDR

            ' Works on the global builder; the assignment later only clears this local reference,
            ' and gXmlBuilder keeps the builder and its contents.
            xmlBldr = gXmlBuilder

            ' A reference is written when either part is set, and ListID wins: with ListID
            ' "80000001" and FullName "Main" only ListID is written, and FullName appears only
            ' when ListID is "".
            If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("VendorRef", "", "", "")
                If VendorRef_ListID <> "" Then xmlBldr.CreateElement("ListID", VendorRef_ListID)
                If VendorRef_FullName <> "" And VendorRef_ListID = "" Then xmlBldr.CreateElement("FullName", VendorRef_FullName)
                xmlBldr.EndAggregate("VendorRef")
            End If


            If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("APAccountRef", "", "", "")
                If APAccountRef_ListID <> "" Then xmlBldr.CreateElement("ListID", APAccountRef_ListID)
                If APAccountRef_FullName <> "" And APAccountRef_ListID = "" Then xmlBldr.CreateElement("FullName", APAccountRef_FullName)
                xmlBldr.EndAggregate("APAccountRef")
            End If

            If TxnDate <> "" Then
                ' QBFormatDate is called twice, once to test and once to write; a date it returns
                ' as "" is simply left out instead of raising an error.
                If xmlBldr.QBFormatDate(TxnDate) <> "" Then xmlBldr.CreateElement("TxnDate", xmlBldr.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then xmlBldr.CreateElement("RefNumber", RefNumber)

            If Memo <> "" Then xmlBldr.CreateElement("Memo", Memo)

            ' IsTaxIncluded and SalesTaxCodeRef are written only when one of these three flags is
            ' set; otherwise they are skipped even if they hold values.
            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then xmlBldr.CreateElement("IsTaxIncluded", xmlBldr.QBFormatBoolean(IsTaxIncluded))

                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    xmlBldr.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then xmlBldr.CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then xmlBldr.CreateElement("FullName", SalesTaxCodeRef_FullName)
                    xmlBldr.EndAggregate("SalesTaxCodeRef")
                End If
            End If

            ' Decimal.Parse throws on text that is not a number, which ends the build through the
            ' Catch and returns that exception's message.
            If ExchangeRate <> "" Then xmlBldr.CreateElement("ExchangeRate", xmlBldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

            If ExternalGUID <> "" Then xmlBldr.CreateElement("ExternalGUID", ExternalGUID)

            ' Each linked transaction adds one LinkToTxnID element carrying only its TxnID; links
            ' with an empty TxnID are skipped.
            For Each link As LinkedTxn In linkedTxnList
                If link.TxnID <> "" Then xmlBldr.CreateElement("LinkToTxnID", link.TxnID)
            Next link

            ' When gSortRecordsBySeqNum is on, the list is reordered in place before writing, so
            ' each line's XML comes out in SeqNum order.
            If gSortRecordsBySeqNum Then SortExpenseLineRetBySeqNum()

            For Each exp As ExpenseLineRet In expenseLineRetList
                ' Each line writes its own fragment into the same shared builder, so it lands
                ' after the header elements already written here.
                exp.BuildXml_AddRq()
            Next exp

            If gSortRecordsBySeqNum Then SortItemLineRetBySeqNum()

            For Each item As ItemLineRet In itemLineRetList
                item.BuildXml_AddRq()
            Next item

            xmlBldr = Nothing

            BuildXml_AddRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            BuildXml_AddRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the modify-request body in the same order as BuildXml_AddRq, but starts with TxnID
    ''' and EditSequence and writes no ExternalGUID or LinkToTxnID elements. Child lines are written
    ''' through their BuildXml_ModRq rather than BuildXml_AddRq.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            Dim xmlBldr As XMLBLDR
            xmlBldr = gXmlBuilder

            ' Emitted only when set; CheckBeforeSend_ModRq is the method that rejects a receipt
            ' missing either value.
            If TxnID <> "" Then xmlBldr.CreateElement("TxnID", TxnID)
            If EditSequence <> "" Then xmlBldr.CreateElement("EditSequence", EditSequence)

            ' Same ListID-over-FullName rule as in BuildXml_AddRq, so only one identifier is sent
            ' per reference.
            If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("VendorRef", "", "", "")
                If VendorRef_ListID <> "" Then xmlBldr.CreateElement("ListID", VendorRef_ListID)
                If VendorRef_FullName <> "" And VendorRef_ListID = "" Then xmlBldr.CreateElement("FullName", VendorRef_FullName)
                xmlBldr.EndAggregate("VendorRef")
            End If


            If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                xmlBldr.OpenAggregateOnly("APAccountRef", "", "", "")
                If APAccountRef_ListID <> "" Then xmlBldr.CreateElement("ListID", APAccountRef_ListID)
                If APAccountRef_FullName <> "" And APAccountRef_ListID = "" Then xmlBldr.CreateElement("FullName", APAccountRef_FullName)
                xmlBldr.EndAggregate("APAccountRef")
            End If

            If TxnDate <> "" Then
                If xmlBldr.QBFormatDate(TxnDate) <> "" Then xmlBldr.CreateElement("TxnDate", xmlBldr.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then xmlBldr.CreateElement("RefNumber", RefNumber)

            If Memo <> "" Then xmlBldr.CreateElement("Memo", Memo)

            If gQBAU Or gQBCA Or gQBUK Then
                If IsTaxIncluded <> "" Then xmlBldr.CreateElement("IsTaxIncluded", xmlBldr.QBFormatBoolean(IsTaxIncluded))

                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    xmlBldr.OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then xmlBldr.CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then xmlBldr.CreateElement("FullName", SalesTaxCodeRef_FullName)
                    xmlBldr.EndAggregate("SalesTaxCodeRef")
                End If
            End If

            ' As in the add path, a non-numeric ExchangeRate aborts the remaining output and its
            ' message is returned.
            If ExchangeRate <> "" Then xmlBldr.CreateElement("ExchangeRate", xmlBldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))

            ' Reorders the expense lines in place when gSortRecordsBySeqNum is on; the list
            ' replaced here is the same field that the loop below then writes.
            If gSortRecordsBySeqNum Then SortExpenseLineRetBySeqNum()

            For Each exp As ExpenseLineRet In expenseLineRetList
                exp.BuildXml_ModRq()
            Next exp

            If gSortRecordsBySeqNum Then SortItemLineRetBySeqNum()

            For Each item As ItemLineRet In itemLineRetList
                item.BuildXml_ModRq()
            Next item

            xmlBldr = Nothing

            BuildXml_ModRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            BuildXml_ModRq = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds expenseLineRetList sorted by SeqNum, with lines marked -1 moved to the end. OrderBy
    ''' is stable, so ties keep their insertion order. Example: SeqNums 3, -1, 1 with TxnLineIDs
    ''' "a", "b", "c" become 1, 3, -1; a line with SeqNum 2 but TxnLineID "-1" would also go to the
    ''' end.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            Dim sortedList As List(Of ExpenseLineRet)
            ' The sorted copy is made before the field is replaced, so the loops below read from
            ' it and not from the list being refilled.
            sortedList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList()

            expenseLineRetList = New List(Of ExpenseLineRet)

            For Each exp As ExpenseLineRet In sortedList
                ' The two conditions are exact opposites, so every line goes into exactly one of
                ' the two passes and none is lost or duplicated.
                If exp.SeqNum <> -1 And exp.TxnLineID <> "-1" Then
                    expenseLineRetList.Add(exp)
                End If
            Next exp

            For Each exp As ExpenseLineRet In sortedList
                ' Second pass appends the -1 lines in their sorted order. Because -1 sorts lowest,
                ' they would otherwise come first.
                If exp.SeqNum = -1 Or exp.TxnLineID = "-1" Then
                    expenseLineRetList.Add(exp)
                End If
            Next exp
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Same two-pass reordering as SortExpenseLineRetBySeqNum, applied to itemLineRetList: lines
    ''' with a real SeqNum and TxnLineID come first in SeqNum order, then every line where either is
    ''' -1.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            Dim sortedList As List(Of ItemLineRet)
            sortedList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList()

            itemLineRetList = New List(Of ItemLineRet)

            For Each item As ItemLineRet In sortedList
                ' Complement of the test in the second loop, so each item line is added exactly
                ' once.
                If item.SeqNum <> -1 And item.TxnLineID <> "-1" Then
                    itemLineRetList.Add(item)
                End If
            Next item

            For Each item As ItemLineRet In sortedList
                If item.SeqNum = -1 Or item.TxnLineID = "-1" Then
                    itemLineRetList.Add(item)
                End If
            Next item
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
