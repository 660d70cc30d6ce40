''' <summary>
''' Bill holds one bill transaction as plain string fields plus lists of child lines, and turns it
''' into request XML. SetDataFromDB fills the fields from a database row and records the bill's
''' TxnID in the global gIDKEYUpdating, which every method here then uses to tag its error log
''' entries. A caller is expected to run the matching CheckBeforeSend method, which returns an empty
''' string when the data is complete, and then the matching BuildXml method. The BuildXml methods do
''' not return XML: they append elements to the shared gXmlBuilder in a fixed order and hand each
''' child line the same builder. When gSortRecordsBySeqNum is set, the private sort helpers reorder
''' the child lists just before they are written. Failures are logged and reported through NewError;
''' the functions return the exception message, and the subs return nothing.
''' </summary>
Public Class Bill

    ''' <summary>
    ''' Linked transactions are written only by BuildXml_AddRq, and only as LinkToTxnID elements
    ''' carrying each entry's TxnID; BuildXml_ModRq ignores this list.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' The expense lines write their own XML into gXmlBuilder through their BuildXml methods, and
    ''' their count feeds both CheckBeforeSend checks. SortExpenseLineRetBySeqNum replaces this
    ''' field with a new list instead of reordering it in place.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    ''' <summary>
    ''' The item lines follow the same pattern as the expense lines: they write their own XML, both
    ''' checks count them, and SortItemLineRetBySeqNum swaps in a new list.
    ''' </summary>
    Public itemLineRetList As New List(Of ItemLineRet)
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)

    ''' <summary>
    ''' Every scalar field is a String that defaults to "", and "" means "not supplied": each build
    ''' step skips a field that is empty instead of sending an empty element.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Only BuildXml_ModRq sends EditSequence, right after TxnID, and CheckBeforeSend_ModRq rejects
    ''' the bill when it is empty.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public APAccountRef_ListID As String = ""
    Public APAccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public DueDate As String = ""
    Public AmountDue As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    ''' <summary>
    ''' In BuildXml_ModRq, any non-empty value here, even one that QBFormatBoolean renders as false,
    ''' sends a ClearExpenseLines element in place of every expense line. ClearItemLines below works
    ''' the same way for the item lines.
    ''' </summary>
    Public ClearExpenseLines As String = ""
    Public ClearItemLines As String = ""
    Public AmountDueInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' IsTaxIncluded is written only when gQBAU, gQBCA or gQBUK is set, and it passes through
    ''' QBFormatBoolean first.
    ''' </summary>
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public IsPaid As String = ""
    Public VendorAddress_Addr1 As String = ""
    Public VendorAddress_Addr2 As String = ""
    Public VendorAddress_Addr3 As String = ""
    Public VendorAddress_Addr4 As String = ""
    Public VendorAddress_Addr5 As String = ""
    Public VendorAddress_City As String = ""
    Public VendorAddress_State As String = ""
    Public VendorAddress_PostalCode As String = ""
    Public VendorAddress_Country As String = ""
    Public VendorAddress_Note As String = ""
    Public OpenAmount As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Operation and LSData are the only fields stored lowercased on load, so a row value of "ADD"
    ''' is kept as "add".
    ''' </summary>
    Public Operation As String = ""
    Public LSData As String = ""

    ''' <summary>
    ''' Each column is looked up by name on the late-bound row, and a DBNull becomes "". Any other
    ''' value is converted implicitly to String. If a column is missing or a conversion fails, the
    ''' Catch block logs the error and the sub returns. Fields before the failing column are already
    ''' updated, and fields after it keep their previous values; the caller gets no signal apart
    ''' from the log and NewError.
    ''' </summary>
    Public Overloads Sub SetDataFromDB(ByRef dr As Object)
        Try
            If IsDBNull(dr("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr("TxnID")
            End If
            ' gIDKEYUpdating is set as soon as TxnID is known, so an error on any later column, or
            ' in the check, build or sort methods, is logged against this bill. Because it is a
            ' global, it holds whichever bill was loaded last. If reading TxnID itself throws, it
            ' keeps the previous bill's id.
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
            If IsDBNull(dr("DueDate")) Then
                DueDate = ""
            Else
                DueDate = dr("DueDate")
            End If
            If IsDBNull(dr("AmountDue")) Then
                AmountDue = ""
            Else
                AmountDue = dr("AmountDue")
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
            If IsDBNull(dr("ClearExpenseLines")) Then
                ClearExpenseLines = ""
            Else
                ClearExpenseLines = dr("ClearExpenseLines")
            End If
            If IsDBNull(dr("ClearItemLines")) Then
                ClearItemLines = ""
            Else
                ClearItemLines = dr("ClearItemLines")
            End If
            If IsDBNull(dr("AmountDueInHomeCurrency")) Then
                AmountDueInHomeCurrency = ""
            Else
                AmountDueInHomeCurrency = dr("AmountDueInHomeCurrency")
            End If
            If IsDBNull(dr("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr("RefNumber")
            End If
            If IsDBNull(dr("TermsRef_ListID")) Then
                TermsRef_ListID = ""
            Else
                TermsRef_ListID = dr("TermsRef_ListID")
            End If
            If IsDBNull(dr("TermsRef_FullName")) Then
                TermsRef_FullName = ""
            Else
                TermsRef_FullName = dr("TermsRef_FullName")
            End If
            If IsDBNull(dr("Memo")) Then
                Memo = ""
            Else
                Memo = dr("Memo")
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
            If IsDBNull(dr("IsPaid")) Then
                IsPaid = ""
            Else
                IsPaid = dr("IsPaid")
            End If
            If IsDBNull(dr("VendorAddress_Addr1")) Then
                VendorAddress_Addr1 = ""
            Else
                VendorAddress_Addr1 = dr("VendorAddress_Addr1")
            End If
            If IsDBNull(dr("VendorAddress_Addr2")) Then
                VendorAddress_Addr2 = ""
            Else
                VendorAddress_Addr2 = dr("VendorAddress_Addr2")
            End If
            If IsDBNull(dr("VendorAddress_Addr3")) Then
                VendorAddress_Addr3 = ""
            Else
                VendorAddress_Addr3 = dr("VendorAddress_Addr3")
            End If
            If IsDBNull(dr("VendorAddress_Addr4")) Then
                VendorAddress_Addr4 = ""
            Else
                VendorAddress_Addr4 = dr("VendorAddress_Addr4")
            End If
            If IsDBNull(dr("VendorAddress_Addr5")) Then
                VendorAddress_Addr5 = ""
            Else
                VendorAddress_Addr5 = dr("VendorAddress_Addr5")
            End If
            If IsDBNull(dr("VendorAddress_City")) Then
                VendorAddress_City = ""
            Else
                VendorAddress_City = dr("VendorAddress_City")
            End If
            If IsDBNull(dr("VendorAddress_State")) Then
                VendorAddress_State = ""
            Else
                VendorAddress_State = dr("VendorAddress_State")
            End If
            If IsDBNull(dr("VendorAddress_PostalCode")) Then
                VendorAddress_PostalCode = ""
            Else
                VendorAddress_PostalCode = dr("VendorAddress_PostalCode")
            End If
            If IsDBNull(dr("VendorAddress_Country")) Then
                VendorAddress_Country = ""
            Else
                VendorAddress_Country = dr("VendorAddress_Country")
            End If
            If IsDBNull(dr("VendorAddress_Note")) Then
                VendorAddress_Note = ""
            Else
                VendorAddress_Note = dr("VendorAddress_Note")
            End If
            If IsDBNull(dr("OpenAmount")) Then
                OpenAmount = ""
            Else
                OpenAmount = dr("OpenAmount")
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
                Operation = LCase(dr("Operation"))
            End If
            If IsDBNull(dr("LSData")) Then
                LSData = ""
            Else
                LSData = LCase(dr("LSData"))
            End If
        Catch ex As Exception
            ' The exception is logged and recorded through NewError but is not rethrown.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' The result is "" when the bill can be added; otherwise it is every failed rule's message
    ''' joined with no separator. For example, a bill with no vendor and no lines returns the vendor
    ''' sentence followed directly by the line sentence.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            CheckBeforeSend_AddRq = ""
            Dim ErrString As String = ""

            If VendorRef_ListID = "" And VendorRef_FullName = "" Then ErrString = ErrString & "To add a bill, you need to enter a vendor ListID or FullName."
            ' Only item lines and expense lines satisfy this rule; item group lines and linked
            ' transactions do not count toward it.
            If itemLineRetList.Count = 0 And expenseLineRetList.Count = 0 Then ErrString = ErrString & "To add a bill record, you need to add at least one ItemLine or ExpenseLine."
            If ErrString <> "" Then
                Return ErrString
            End If
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception message is returned, so an unexpected failure also produces a
            ' non-empty result, just as a failed rule does.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' A modify needs TxnID and EditSequence, but unlike an add it does not need a vendor. The
    ''' check that the bill has at least one line applies even when ClearExpenseLines or
    ''' ClearItemLines is set.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            CheckBeforeSend_ModRq = ""
            Dim ErrString As String = ""

            If TxnID = "" Then ErrString = ErrString & "To update a bill record, you have to provide a valid TxnID."
            If EditSequence = "" Then ErrString = ErrString & "To update a bill record, you have to provide a valid EditSequence."
            If itemLineRetList.Count = 0 And expenseLineRetList.Count = 0 Then ErrString = ErrString & "To update a bill record, you need to add at least one ItemLine or ExpenseLine."
            If ErrString <> "" Then
                Return ErrString
            End If
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Elements are appended to gXmlBuilder in the order of the calls below, so moving a block
    ''' changes the order of the elements in the request. The method returns "" on success. On
    ''' failure it returns the exception message, and anything already appended stays in the
    ''' builder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' VendorRef is always opened here, even when both of its values are empty. Both
                ' ListID and FullName are written when both are set. In the other references, and
                ' in the modify request, ListID takes precedence instead.
                .OpenAggregateOnly("VendorRef", "", "", "")
                If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                .EndAggregate("VendorRef")
                ' VendorAddress is written only if at least one part is non-empty. Inside it, the
                ' parts are always in the order Addr1 to Addr5, City, State, PostalCode, Country,
                ' Note, whatever the order of the test.
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" Or VendorAddress_City <> "" Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_State <> "" Then
                    .OpenAggregateOnly("VendorAddress", "", "", "")
                    If VendorAddress_Addr1 <> "" Then .CreateElement("Addr1", VendorAddress_Addr1)
                    If VendorAddress_Addr2 <> "" Then .CreateElement("Addr2", VendorAddress_Addr2)
                    If VendorAddress_Addr3 <> "" Then .CreateElement("Addr3", VendorAddress_Addr3)
                    If VendorAddress_Addr4 <> "" Then .CreateElement("Addr4", VendorAddress_Addr4)
                    If VendorAddress_Addr5 <> "" Then .CreateElement("Addr5", VendorAddress_Addr5)
                    If VendorAddress_City <> "" Then .CreateElement("City", VendorAddress_City)
                    If VendorAddress_State <> "" Then .CreateElement("State", VendorAddress_State)
                    If VendorAddress_PostalCode <> "" Then .CreateElement("PostalCode", VendorAddress_PostalCode)
                    If VendorAddress_Country <> "" Then .CreateElement("Country", VendorAddress_Country)
                    If VendorAddress_Note <> "" Then .CreateElement("Note", VendorAddress_Note)
                    .EndAggregate("VendorAddress")
                End If
                ' When both APAccountRef values are set, only ListID is written: ListID "80000001"
                ' with any FullName yields a single ListID element.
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
                ' QBFormatDate is called twice, once to test and once to write. When it yields "",
                ' the date is left out rather than sent empty.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))

                If DueDate <> "" Then If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))

                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                ' TermsRef follows the same rule as APAccountRef: it is written when either value
                ' is set, and ListID wins over FullName.
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then
                        .CreateElement("ListID", TermsRef_ListID)
                    End If
                    If TermsRef_FullName <> "" And TermsRef_ListID = "" Then
                        .CreateElement("FullName", TermsRef_FullName)
                    End If
                    .EndAggregate("TermsRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                End If

                ' SalesTaxCodeRef follows the same rule: it is written when either value is set,
                ' and ListID wins over FullName.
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
                ' ExchangeRate is sent only when multi-currency is on. Decimal.Parse uses the
                ' current culture and throws on text such as "abc", which jumps to the Catch
                ' block, so ExternalGUID, the linked transactions and every line are never
                ' written.
                If Preferences.IsMultiCurrencyOn Then
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' The sort runs right before the list is read, so the order written is the sorted
                ' order, and the bill keeps that order afterwards.
                If gSortRecordsBySeqNum Then SortLinkedTxnBySeqNum()
                ' Entries with an empty TxnID are skipped without any error.
                For Each txnLink As LinkedTxn In linkedTxnList
                    If txnLink.TxnID <> "" Then
                        .CreateElement("LinkToTxnID", txnLink.TxnID)
                    End If
                Next
                If gSortRecordsBySeqNum Then SortExpenseLineRetBySeqNum()
                ' All expense lines are written before any item line, and each line appends its
                ' own elements to the same builder.
                For Each expenseLine As ExpenseLineRet In expenseLineRetList
                    expenseLine.BuildXml_AddRq()
                Next
                If gSortRecordsBySeqNum Then SortItemLineRetBySeqNum()
                For Each itemLine As ItemLineRet In itemLineRetList
                    itemLine.BuildXml_AddRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' The modify request starts with TxnID and EditSequence. VendorRef is optional here, and
    ''' ListID wins over FullName. Unlike the add request, it does not write linked transactions or
    ''' ExternalGUID. The return values and partial builder output work as in BuildXml_AddRq.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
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
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" Or VendorAddress_City <> "" Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_State <> "" Then
                    .OpenAggregateOnly("VendorAddress", "", "", "")
                    If VendorAddress_Addr1 <> "" Then .CreateElement("Addr1", VendorAddress_Addr1)
                    If VendorAddress_Addr2 <> "" Then .CreateElement("Addr2", VendorAddress_Addr2)
                    If VendorAddress_Addr3 <> "" Then .CreateElement("Addr3", VendorAddress_Addr3)
                    If VendorAddress_Addr4 <> "" Then .CreateElement("Addr4", VendorAddress_Addr4)
                    If VendorAddress_Addr5 <> "" Then .CreateElement("Addr5", VendorAddress_Addr5)
                    If VendorAddress_City <> "" Then .CreateElement("City", VendorAddress_City)
                    If VendorAddress_State <> "" Then .CreateElement("State", VendorAddress_State)
                    If VendorAddress_PostalCode <> "" Then .CreateElement("PostalCode", VendorAddress_PostalCode)
                    If VendorAddress_Country <> "" Then .CreateElement("Country", VendorAddress_Country)
                    If VendorAddress_Note <> "" Then .CreateElement("Note", VendorAddress_Note)
                    .EndAggregate("VendorAddress")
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
                ' Dates go through QBFormatDate twice, as in the add request, and are dropped when
                ' the formatted result is empty.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If DueDate <> "" Then If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then
                        .CreateElement("ListID", TermsRef_ListID)
                    End If
                    If TermsRef_FullName <> "" And TermsRef_ListID = "" Then
                        .CreateElement("FullName", TermsRef_FullName)
                    End If
                    .EndAggregate("TermsRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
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
                ' The same parse rule as in the add request applies: a non-numeric ExchangeRate
                ' throws, and the line sections below are never written.
                If Preferences.IsMultiCurrencyOn Then
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' The clear flag and the expense lines exclude each other. If ClearExpenseLines
                ' has any value, the flag is sent and the expense lines are neither sorted nor
                ' written; otherwise every expense line writes its modify XML.
                If ClearExpenseLines <> "" Then
                    .CreateElement("ClearExpenseLines", .QBFormatBoolean(ClearExpenseLines))
                Else
                    If gSortRecordsBySeqNum Then SortExpenseLineRetBySeqNum()
                    For Each expenseLine As ExpenseLineRet In expenseLineRetList
                        expenseLine.BuildXml_ModRq()
                    Next
                End If
                ' The clear flag and the item lines exclude each other in the same way: a
                ' non-empty ClearItemLines sends the flag and skips every item line.
                If ClearItemLines <> "" Then
                    .CreateElement("ClearItemLines", .QBFormatBoolean(ClearItemLines))
                Else
                    If gSortRecordsBySeqNum Then SortItemLineRetBySeqNum()
                    For Each itemLine As ItemLineRet In itemLineRetList
                        itemLine.BuildXml_ModRq()
                    Next
                End If
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is stable, so lines with equal SeqNum keep their relative order. Lines with SeqNum
    ''' -1 or TxnLineID "-1" are then moved to the end, still in sorted order. For example, SeqNums
    ''' 3, -1, 1 sort to -1, 1, 3, and the two passes below produce 1, 3, -1. A line with SeqNum 2
    ''' and TxnLineID "-1" also goes to the end.
    ''' </summary>
    Private Sub SortExpenseLineRetBySeqNum()
        Try
            Dim tmpExpenseLineRetList As New List(Of ExpenseLineRet)

            tmpExpenseLineRetList = expenseLineRetList.OrderBy(Function(ExpenseLineRet) ExpenseLineRet.SeqNum).ToList()
            ' The field now points to a new list, so any reference a caller took to the old list
            ' earlier keeps the old order.
            expenseLineRetList = New List(Of ExpenseLineRet)
            For Each expenseLine As ExpenseLineRet In tmpExpenseLineRetList
                ' The first pass keeps only the lines that have both a real SeqNum and a real
                ' TxnLineID.
                If expenseLine.SeqNum <> -1 And expenseLine.TxnLineID <> "-1" Then
                    expenseLineRetList.Add(expenseLine)
                End If
            Next
            For Each expenseLine As ExpenseLineRet In tmpExpenseLineRetList
                ' The second pass appends the rest, so every line appears exactly once.
                If expenseLine.SeqNum = -1 Or expenseLine.TxnLineID = "-1" Then
                    expenseLineRetList.Add(expenseLine)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortExpenseLineRetBySeqNum. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SortExpenseLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' The item lines are sorted by the same rules as the expense lines: a stable sort by SeqNum,
    ''' with lines where SeqNum is -1 or TxnLineID is "-1" moved to the end.
    ''' </summary>
    Private Sub SortItemLineRetBySeqNum()
        Try
            Dim tmpItemLineRetList As New List(Of ItemLineRet)

            tmpItemLineRetList = itemLineRetList.OrderBy(Function(ItemLineRet) ItemLineRet.SeqNum).ToList()
            ' Replacing the field with a new list means earlier references to the old list keep
            ' the old order.
            itemLineRetList = New List(Of ItemLineRet)
            For Each itemLine As ItemLineRet In tmpItemLineRetList
                If itemLine.SeqNum <> -1 And itemLine.TxnLineID <> "-1" Then
                    itemLineRetList.Add(itemLine)
                End If
            Next
            For Each itemLine As ItemLineRet In tmpItemLineRetList
                If itemLine.SeqNum = -1 Or itemLine.TxnLineID = "-1" Then
                    itemLineRetList.Add(itemLine)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortItemLineRetBySeqNum. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SortItemLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Linked transactions have no TxnLineID test, so only a SeqNum of -1 sends an entry to the
    ''' end. For example, SeqNums -1, 5, 2 become 2, 5, -1.
    ''' </summary>
    Private Sub SortLinkedTxnBySeqNum()
        Try
            Dim tmpLinkedTxnList As New List(Of LinkedTxn)

            tmpLinkedTxnList = linkedTxnList.OrderBy(Function(LinkedTxn) LinkedTxn.SeqNum).ToList()
            linkedTxnList = New List(Of LinkedTxn)
            For Each txnLink As LinkedTxn In tmpLinkedTxnList
                If txnLink.SeqNum <> -1 Then
                    linkedTxnList.Add(txnLink)
                End If
            Next
            For Each txnLink As LinkedTxn In tmpLinkedTxnList
                If txnLink.SeqNum = -1 Then
                    linkedTxnList.Add(txnLink)
                End If
            Next
        Catch ex As Exception
            ' As in the other sort helpers, an error is logged and the method returns, leaving
            ' linkedTxnList as it was at the moment of the failure.
            glog.LogEntry(gError, ex.Message & ". Method: SortLinkedTxnBySeqNum. Bill: " & gIDKEYUpdating, gMyName, False)
            NewError("Bill", "SortLinkedTxnBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
