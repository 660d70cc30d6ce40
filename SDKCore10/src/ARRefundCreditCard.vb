''' <summary>
''' Holds one credit-card refund record as strings, loads it from a database row, checks it and
''' writes its add-request XML. SetDataFromDB fills the fields from a row, turning DB nulls into
''' empty strings, and sets the global gIDKEYUpdating that every error handler here reports.
''' appliedToTxnRetList is not filled by this class. CheckBeforeSend_AddRq and BuildXml_AddRq then
''' read the fields: the first returns a message when required data is missing, and the second
''' appends elements to the shared gXmlBuilder, reordering the applied list first when
''' gSortRecordsBySeqNum is set. Each method catches its own exceptions and logs them through glog
''' and NewError, and the two functions return the message instead of throwing.
''' </summary>
Public Class ARRefundCreditCard

    ''' <summary>
    ''' Transactions this refund is applied to. SetDataFromDB does not load this list, so it must be
    ''' filled separately before the XML is built. Each entry becomes one RefundAppliedToTxnAdd
    ''' element, and CheckBeforeSend_AddRq rejects an empty list. SortAppliedToTxnRetBySeqNum
    ''' replaces it with a new list instance, so a reference taken before sorting keeps the old
    ''' order.
    ''' </summary>
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)

    ''' <summary>
    ''' Every field is a string that defaults to "". Throughout the builder, an empty string means
    ''' "not supplied" and the matching element is left out. Numbers and dates are kept as text and
    ''' only parsed when the XML is written.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public RefundFromAccountRef_ListID As String = ""
    Public RefundFromAccountRef_FullName As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public TotalAmount As String = ""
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
    Public PaymentMethodRef_ListID As String = ""
    Public PaymentMethodRef_FullName As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' Fields with the CCTII_ prefix are written inside the CreditCardTxnInputInfo aggregate.
    ''' NameOnCard, the card number and the expiration month and year must all be non-empty, or the
    ''' whole credit-card block is skipped.
    ''' </summary>
    Public CCTII_CreditCardNumber As String = ""
    Public CCTII_ExpirationMonth As String = ""
    Public CCTII_ExpirationYear As String = ""
    Public CCTII_NameOnCard As String = ""
    Public CCTII_CreditCardAddress As String = ""
    Public CCTII_CreditCardPostalCode As String = ""
    Public CCTII_CommercialCardCode As String = ""
    Public CCTII_TransactionMode As String = ""
    Public CCTII_CreditCardTxnType As String = ""
    ''' <summary>
    ''' Fields with the CCTRI_ prefix are written inside CreditCardTxnResultInfo. ResultCode,
    ''' ResultMessage, CreditCardTransID, MerchantAccountNumber, PaymentStatus and
    ''' TxnAuthorizationStamp are all required for the block to be written.
    ''' </summary>
    Public CCTRI_ResultCode As String = ""
    Public CCTRI_ResultMessage As String = ""
    Public CCTRI_CreditCardTransID As String = ""
    Public CCTRI_MerchantAccountNumber As String = ""
    Public CCTRI_AuthorizationCode As String = ""
    Public CCTRI_AVSStreet As String = ""
    Public CCTRI_AVSZip As String = ""
    Public CCTRI_CardSecurityCodeMatch As String = ""
    Public CCTRI_ReconBatchID As String = ""
    Public CCTRI_PaymentGroupingCode As String = ""
    Public CCTRI_PaymentStatus As String = ""
    Public CCTRI_TxnAuthorizationTime As String = ""
    Public CCTRI_TxnAuthorizationStamp As String = ""
    Public CCTRI_ClientTransID As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public ExchangeRate As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored in lower case by SetDataFromDB, so any comparison against it elsewhere has to use
    ''' lower-case text.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name through late binding, so dr only needs a
    ''' string-indexed default member. A missing column or a value that cannot convert to String
    ''' raises an exception. That exception is logged and swallowed, so fields read before the
    ''' failing column hold the new row's values while the rest keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set right after TxnID is read, so a failure on any later column, and any error in
            ' the other methods, is logged against this record's id.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("RefundFromAccountRef_ListID")) Then RefundFromAccountRef_ListID = "" Else RefundFromAccountRef_ListID = dr("RefundFromAccountRef_ListID")
            If IsDBNull(dr("RefundFromAccountRef_FullName")) Then RefundFromAccountRef_FullName = "" Else RefundFromAccountRef_FullName = dr("RefundFromAccountRef_FullName")
            If IsDBNull(dr("ARAccountRef_ListID")) Then ARAccountRef_ListID = "" Else ARAccountRef_ListID = dr("ARAccountRef_ListID")
            If IsDBNull(dr("ARAccountRef_FullName")) Then ARAccountRef_FullName = "" Else ARAccountRef_FullName = dr("ARAccountRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("Address_Addr1")) Then Address_Addr1 = "" Else Address_Addr1 = dr("Address_Addr1")
            If IsDBNull(dr("Address_Addr2")) Then Address_Addr2 = "" Else Address_Addr2 = dr("Address_Addr2")
            If IsDBNull(dr("Address_Addr3")) Then Address_Addr3 = "" Else Address_Addr3 = dr("Address_Addr3")
            If IsDBNull(dr("Address_Addr4")) Then Address_Addr4 = "" Else Address_Addr4 = dr("Address_Addr4")
            If IsDBNull(dr("Address_Addr5")) Then Address_Addr5 = "" Else Address_Addr5 = dr("Address_Addr5")
            If IsDBNull(dr("Address_City")) Then Address_City = "" Else Address_City = dr("Address_City")
            If IsDBNull(dr("Address_State")) Then Address_State = "" Else Address_State = dr("Address_State")
            If IsDBNull(dr("Address_PostalCode")) Then Address_PostalCode = "" Else Address_PostalCode = dr("Address_PostalCode")
            If IsDBNull(dr("Address_Country")) Then Address_Country = "" Else Address_Country = dr("Address_Country")
            If IsDBNull(dr("Address_Note")) Then Address_Note = "" Else Address_Note = dr("Address_Note")
            If IsDBNull(dr("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            If IsDBNull(dr("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("CCTII_CreditCardNumber")) Then CCTII_CreditCardNumber = "" Else CCTII_CreditCardNumber = dr("CCTII_CreditCardNumber")
            If IsDBNull(dr("CCTII_ExpirationMonth")) Then CCTII_ExpirationMonth = "" Else CCTII_ExpirationMonth = dr("CCTII_ExpirationMonth")
            If IsDBNull(dr("CCTII_ExpirationYear")) Then CCTII_ExpirationYear = "" Else CCTII_ExpirationYear = dr("CCTII_ExpirationYear")
            If IsDBNull(dr("CCTII_NameOnCard")) Then CCTII_NameOnCard = "" Else CCTII_NameOnCard = dr("CCTII_NameOnCard")
            If IsDBNull(dr("CCTII_CreditCardAddress")) Then CCTII_CreditCardAddress = "" Else CCTII_CreditCardAddress = dr("CCTII_CreditCardAddress")
            If IsDBNull(dr("CCTII_CreditCardPostalCode")) Then CCTII_CreditCardPostalCode = "" Else CCTII_CreditCardPostalCode = dr("CCTII_CreditCardPostalCode")
            If IsDBNull(dr("CCTII_CommercialCardCode")) Then CCTII_CommercialCardCode = "" Else CCTII_CommercialCardCode = dr("CCTII_CommercialCardCode")
            If IsDBNull(dr("CCTII_TransactionMode")) Then CCTII_TransactionMode = "" Else CCTII_TransactionMode = dr("CCTII_TransactionMode")
            If IsDBNull(dr("CCTII_CreditCardTxnType")) Then CCTII_CreditCardTxnType = "" Else CCTII_CreditCardTxnType = dr("CCTII_CreditCardTxnType")
            If IsDBNull(dr("CCTRI_ResultCode")) Then CCTRI_ResultCode = "" Else CCTRI_ResultCode = dr("CCTRI_ResultCode")
            If IsDBNull(dr("CCTRI_ResultMessage")) Then CCTRI_ResultMessage = "" Else CCTRI_ResultMessage = dr("CCTRI_ResultMessage")
            If IsDBNull(dr("CCTRI_CreditCardTransID")) Then CCTRI_CreditCardTransID = "" Else CCTRI_CreditCardTransID = dr("CCTRI_CreditCardTransID")
            If IsDBNull(dr("CCTRI_MerchantAccountNumber")) Then CCTRI_MerchantAccountNumber = "" Else CCTRI_MerchantAccountNumber = dr("CCTRI_MerchantAccountNumber")
            If IsDBNull(dr("CCTRI_AuthorizationCode")) Then CCTRI_AuthorizationCode = "" Else CCTRI_AuthorizationCode = dr("CCTRI_AuthorizationCode")
            If IsDBNull(dr("CCTRI_AVSStreet")) Then CCTRI_AVSStreet = "" Else CCTRI_AVSStreet = dr("CCTRI_AVSStreet")
            If IsDBNull(dr("CCTRI_AVSZip")) Then CCTRI_AVSZip = "" Else CCTRI_AVSZip = dr("CCTRI_AVSZip")
            If IsDBNull(dr("CCTRI_CardSecurityCodeMatch")) Then CCTRI_CardSecurityCodeMatch = "" Else CCTRI_CardSecurityCodeMatch = dr("CCTRI_CardSecurityCodeMatch")
            If IsDBNull(dr("CCTRI_ReconBatchID")) Then CCTRI_ReconBatchID = "" Else CCTRI_ReconBatchID = dr("CCTRI_ReconBatchID")
            If IsDBNull(dr("CCTRI_PaymentGroupingCode")) Then CCTRI_PaymentGroupingCode = "" Else CCTRI_PaymentGroupingCode = dr("CCTRI_PaymentGroupingCode")
            If IsDBNull(dr("CCTRI_PaymentStatus")) Then CCTRI_PaymentStatus = "" Else CCTRI_PaymentStatus = dr("CCTRI_PaymentStatus")
            If IsDBNull(dr("CCTRI_TxnAuthorizationTime")) Then CCTRI_TxnAuthorizationTime = "" Else CCTRI_TxnAuthorizationTime = dr("CCTRI_TxnAuthorizationTime")
            If IsDBNull(dr("CCTRI_TxnAuthorizationStamp")) Then CCTRI_TxnAuthorizationStamp = "" Else CCTRI_TxnAuthorizationStamp = dr("CCTRI_TxnAuthorizationStamp")
            If IsDBNull(dr("CCTRI_ClientTransID")) Then CCTRI_ClientTransID = "" Else CCTRI_ClientTransID = dr("CCTRI_ClientTransID")
            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lower-cased on load, unlike every other field, which is copied as it is.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))

        Catch ex As Exception
            ' The failure is recorded twice: as a log entry and through NewError. Both are keyed
            ' by gIDKEYUpdating, which holds this row's TxnID if that column was read before the
            ' exception.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ARRefundCreditCard: " & gIDKEYUpdating, gMyName)
            NewError("ARRefundCreditCard", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record can be sent. Otherwise it returns the text of every failed rule
    ''' joined together. For example, with both customer fields empty and no applied transactions,
    ''' both messages come back in one string. BuildXml_AddRq does not repeat these checks itself.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim s As String = ""
            ' A customer is accepted by either ListID or FullName. Only when both are empty is the
            ' record rejected.
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then s &= "To add an ARRefundCreditCard, you need to enter a Customer ListID or FullName."
            If appliedToTxnRetList.Count = 0 Then s &= "To add an ARRefundCreditCard, you need to enter at least one RefundAppliedToTxn"

            Return s
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ARRefundCreditCard: " & gIDKEYUpdating, gMyName)
            NewError("ARRefundCreditCard", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return (ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes this record's child elements into the shared builder, in the order they must appear,
    ''' so a new element has to be inserted at its place in this sequence. Returns "" on success or
    ''' the exception message on failure. Elements written before a failure stay in the builder,
    ''' because nothing here removes them.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            Dim myxb As XMLBLDR

            ' myxb is only a local alias for the global builder. Output accumulates in whatever
            ' state gXmlBuilder already has, so any enclosing element has to be opened by the
            ' caller.
            myxb = gXmlBuilder

            ' The same pattern is used for each reference: the aggregate is written when either
            ' ListID or FullName is set. ListID takes precedence, and FullName is written only
            ' when ListID is empty, so a reference never carries both.
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                myxb.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then myxb.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then myxb.CreateElement("FullName", CustomerRef_FullName)
                myxb.EndAggregate("CustomerRef")
            End If
            If RefundFromAccountRef_ListID <> "" Or RefundFromAccountRef_FullName <> "" Then
                myxb.OpenAggregateOnly("RefundFromAccountRef", "", "", "")
                If RefundFromAccountRef_ListID <> "" Then myxb.CreateElement("ListID", RefundFromAccountRef_ListID)
                If RefundFromAccountRef_FullName <> "" And RefundFromAccountRef_ListID = "" Then myxb.CreateElement("FullName", RefundFromAccountRef_FullName)
                myxb.EndAggregate("RefundFromAccountRef")
            End If
            If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                myxb.OpenAggregateOnly("ARAccountRef", "", "", "")
                If ARAccountRef_ListID <> "" Then myxb.CreateElement("ListID", ARAccountRef_ListID)
                If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then myxb.CreateElement("FullName", ARAccountRef_FullName)
                myxb.EndAggregate("ARAccountRef")
            End If

            ' QBFormatDate is called twice, once to test and once to write. If it yields "" for
            ' the stored text, TxnDate is silently left out instead of raising an error.
            If TxnDate <> "" Then If myxb.QBFormatDate(TxnDate) <> "" Then myxb.CreateElement("TxnDate", myxb.QBFormatDate(TxnDate))
            If RefNumber <> "" Then myxb.CreateElement("RefNumber", RefNumber)

            ' Address is opened only if at least one of its ten fields is non-empty. Inside it,
            ' each field is written on its own, in the order Addr1 to Addr5, City, Country, Note,
            ' PostalCode, State.
            If Address_Addr1 <> "" Or Address_Addr2 <> "" Or Address_Addr3 <> "" Or Address_Addr4 <> "" Or Address_Addr5 <> "" Or Address_City <> "" Or Address_Country <> "" Or Address_Note <> "" Or Address_PostalCode <> "" Or Address_State <> "" Then
                myxb.OpenAggregateOnly("Address", "", "", "")
                If Address_Addr1 <> "" Then myxb.CreateElement("Addr1", Address_Addr1)
                If Address_Addr2 <> "" Then myxb.CreateElement("Addr2", Address_Addr2)
                If Address_Addr3 <> "" Then myxb.CreateElement("Addr3", Address_Addr3)
                If Address_Addr4 <> "" Then myxb.CreateElement("Addr4", Address_Addr4)
                If Address_Addr5 <> "" Then myxb.CreateElement("Addr5", Address_Addr5)
                If Address_City <> "" Then myxb.CreateElement("City", Address_City)
                If Address_Country <> "" Then myxb.CreateElement("Country", Address_Country)
                If Address_Note <> "" Then myxb.CreateElement("Note", Address_Note)
                If Address_PostalCode <> "" Then myxb.CreateElement("PostalCode", Address_PostalCode)
                If Address_State <> "" Then myxb.CreateElement("State", Address_State)
                myxb.EndAggregate("Address")
            End If

            If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                myxb.OpenAggregateOnly("PaymentMethodRef", "", "", "")
                If PaymentMethodRef_ListID <> "" Then myxb.CreateElement("ListID", PaymentMethodRef_ListID)
                If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then myxb.CreateElement("FullName", PaymentMethodRef_FullName)
                myxb.EndAggregate("PaymentMethodRef")
            End If
            If Memo <> "" Then myxb.CreateElement("Memo", Memo)

            ' Both flags must be true for any card data to be sent; a partial set sends nothing.
            ' For example, with the number, month and year filled but NameOnCard empty, isCardInfo
            ' stays False and the whole CreditCardTxnInfo block is omitted.
            Dim isCardInfo As Boolean = False
            If CCTII_CreditCardNumber <> "" And CCTII_ExpirationMonth <> "" And CCTII_ExpirationYear <> "" And CCTII_NameOnCard <> "" Then isCardInfo = True
            Dim isCardResults As Boolean = False
            If CCTRI_ResultCode <> "" And CCTRI_ResultMessage <> "" And CCTRI_CreditCardTransID <> "" And CCTRI_MerchantAccountNumber <> "" And CCTRI_PaymentStatus <> "" And CCTRI_TxnAuthorizationStamp <> "" Then isCardResults = True

            ' Card data is also gated by the personal-data preference. When access is not allowed,
            ' the card fields are ignored even if every required one is set.
            If Preferences.IsPersonalDataAccessAllowed Then
                If isCardInfo And isCardResults Then
                    myxb.OpenAggregateOnly("CreditCardTxnInfo", "", "", "")
                    myxb.OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                    ' The four checks here always pass, because isCardInfo already required these
                    ' fields. Only the optional fields after them can actually be skipped.
                    If CCTII_CreditCardNumber <> "" Then myxb.CreateElement("CreditCardNumber", CCTII_CreditCardNumber)
                    If CCTII_ExpirationMonth <> "" Then myxb.CreateElement("ExpirationMonth", CCTII_ExpirationMonth)
                    If CCTII_ExpirationYear <> "" Then myxb.CreateElement("ExpirationYear", CCTII_ExpirationYear)
                    If CCTII_NameOnCard <> "" Then myxb.CreateElement("NameOnCard", CCTII_NameOnCard)
                    If CCTII_CreditCardAddress <> "" Then myxb.CreateElement("CreditCardAddress", CCTII_CreditCardAddress)
                    If CCTII_CreditCardPostalCode <> "" Then myxb.CreateElement("CreditCardPostalCode", CCTII_CreditCardPostalCode)
                    If CCTII_CommercialCardCode <> "" Then myxb.CreateElement("CommercialCardCode", CCTII_CommercialCardCode)
                    If CCTII_TransactionMode <> "" Then myxb.CreateElement("TransactionMode", CCTII_TransactionMode)
                    If CCTII_CreditCardTxnType <> "" Then myxb.CreateElement("CreditCardTxnType", CCTII_CreditCardTxnType)
                    myxb.EndAggregate("CreditCardTxnInputInfo")

                    myxb.OpenAggregateOnly("CreditCardTxnResultInfo", "", "", "")
                    If CCTRI_ResultCode <> "" Then myxb.CreateElement("ResultCode", CCTRI_ResultCode)
                    If CCTRI_ResultMessage <> "" Then myxb.CreateElement("ResultMessage", CCTRI_ResultMessage)
                    If CCTRI_CreditCardTransID <> "" Then myxb.CreateElement("CreditCardTransID", CCTRI_CreditCardTransID)
                    If CCTRI_MerchantAccountNumber <> "" Then myxb.CreateElement("MerchantAccountNumber", CCTRI_MerchantAccountNumber)
                    If CCTRI_AuthorizationCode <> "" Then myxb.CreateElement("AuthorizationCode", CCTRI_AuthorizationCode)
                    If CCTRI_AVSStreet <> "" Then myxb.CreateElement("AVSStreet", CCTRI_AVSStreet)
                    If CCTRI_AVSZip <> "" Then myxb.CreateElement("AVSZip", CCTRI_AVSZip)
                    If CCTRI_CardSecurityCodeMatch <> "" Then myxb.CreateElement("CardSecurityCodeMatch", CCTRI_CardSecurityCodeMatch)
                    If CCTRI_ReconBatchID <> "" Then myxb.CreateElement("ReconBatchID", CCTRI_ReconBatchID)
                    If CCTRI_PaymentGroupingCode <> "" Then myxb.CreateElement("PaymentGroupingCode", CCTRI_PaymentGroupingCode)
                    If CCTRI_PaymentStatus <> "" Then myxb.CreateElement("PaymentStatus", CCTRI_PaymentStatus)
                    ' The stored text is parsed with DateTime.Parse under the current culture
                    ' before formatting. Text that does not parse throws, which ends the method
                    ' through the Catch with the card aggregates still open in the builder.
                    If CCTRI_TxnAuthorizationTime <> "" Then myxb.CreateElement("TxnAuthorizationTime", myxb.QBFormatDateTime(DateTime.Parse(CCTRI_TxnAuthorizationTime)))
                    If CCTRI_TxnAuthorizationStamp <> "" Then myxb.CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                    If CCTRI_ClientTransID <> "" Then myxb.CreateElement("ClientTransID", CCTRI_ClientTransID)
                    myxb.EndAggregate("CreditCardTxnResultInfo")

                    myxb.EndAggregate("CreditCardTxnInfo")
                End If
            End If

            ' Parsed with Decimal.Parse under the current culture. For example, "1.25" parses in a
            ' culture that uses a dot as the decimal separator. Unparseable text sends control to
            ' the Catch, which returns the message.
            If ExchangeRate <> "" Then myxb.CreateElement("ExchangeRate", myxb.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            If ExternalGUID <> "" Then myxb.CreateElement("ExternalGUID", ExternalGUID)
            ' Reordering happens only under the global setting. Otherwise the applied transactions
            ' are written in the order they were added to the list.
            If gSortRecordsBySeqNum Then SortAppliedToTxnRetBySeqNum()
            ' Each applied transaction becomes one RefundAppliedToTxnAdd with its TxnID and
            ' RefundAmount. An empty list writes nothing here, which is why the add check demands
            ' at least one entry.
            For Each r As AppliedToTxnRet In appliedToTxnRetList
                myxb.OpenAggregateOnly("RefundAppliedToTxnAdd", "", "", "")
                If r.TxnID <> "" Then myxb.CreateElement("TxnID", r.TxnID)
                ' Amount is parsed as a Decimal with the current culture before
                ' QBFormatDecimalTotal formats it. A non-numeric amount throws and aborts the rest
                ' of the list.
                If r.Amount <> "" Then myxb.CreateElement("RefundAmount", myxb.QBFormatDecimalTotal(Decimal.Parse(r.Amount)))
                myxb.EndAggregate("RefundAppliedToTxnAdd")
            Next
            ' Clears only the local alias. gXmlBuilder still holds the builder and everything
            ' written to it.
            myxb = Nothing
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ARRefundCreditCard: " & gIDKEYUpdating, gMyName)
            NewError("ARRefundCreditCard", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return (ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Orders the applied transactions by SeqNum ascending, with entries whose SeqNum is -1 moved
    ''' to the end. For example, SeqNums 3, -1, 1, 2 first sort to -1, 1, 2, 3 and end as 1, 2, 3,
    ''' -1. LINQ Order By is stable, so entries with equal SeqNum keep their original relative
    ''' order.
    ''' </summary>
    Private Sub SortAppliedToTxnRetBySeqNum()

        Try
            Dim appliedToTxnRetListTemp As List(Of AppliedToTxnRet) = New List(Of AppliedToTxnRet)

            appliedToTxnRetListTemp = (From o As AppliedToTxnRet In appliedToTxnRetList
                                       Select o Order By o.SeqNum).ToList

            ' The field is pointed at a fresh list, and the two passes below refill it from the
            ' sorted copy.
            appliedToTxnRetList = New List(Of AppliedToTxnRet)

            ' The first pass keeps every entry with a real SeqNum, in ascending order.
            For Each r As AppliedToTxnRet In appliedToTxnRetListTemp
                If r.SeqNum <> -1 Then appliedToTxnRetList.Add(r)
            Next

            ' The second pass appends the -1 entries after them, still in their original relative
            ' order.
            For Each r As AppliedToTxnRet In appliedToTxnRetListTemp
                If r.SeqNum = -1 Then appliedToTxnRetList.Add(r)
            Next

        Catch ex As Exception
            ' The exception is logged and swallowed, so BuildXml_AddRq goes on to write whatever
            ' the list holds at that point.
            glog.LogEntry(gError, ex.Message & ". Method: SortAppliedToTxnRetBySeqNum. ARRefundCreditCard: " & gIDKEYUpdating, gMyName)
            NewError("ARRefundCreditCard", "SortAppliedToTxnRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
End Class
