''' <summary>
''' Holds one sales receipt as a flat set of string fields plus a list of line objects, and turns it
''' into request XML. SetDataFromDB fills the fields from a database row, turning DBNull into an
''' empty string and putting the TxnID in the shared gIDKEYUpdating so later error logs can name
''' this receipt. The CheckBeforeSend functions return an empty string when the record passes and a
''' message otherwise, so a caller can test the result before building. Both BuildXml functions
''' append elements to the shared gXmlBuilder, skipping empty fields, then may sort the lines by
''' SeqNum before calling each line's own builder. Every method catches its exceptions and logs them
''' through glog and NewError, and each function returns the exception message as its result.
''' </summary>
Public Class SalesReceipt

    ''' <summary>
    ''' Line objects for this receipt. Both builders walk this list in order after writing every
    ''' header element. SortSalesReceiptLineRetBySeqNum replaces it with a new list instance, so a
    ''' reference to the old list taken earlier will not see the new order.
    ''' </summary>
    Public salesReceiptLineRetList As New List(Of SalesReceiptLineRet)
    Public salesReceiptLineGroupRetList As New List(Of SalesReceiptLineGroupRet)

    ''' <summary>
    ''' Every field is a String that starts out as "" and is reset to "" for DBNull columns. The
    ''' builders treat "" as "not supplied" and leave that element out of the XML entirely. Numbers,
    ''' dates and flags are therefore held as text and only parsed or formatted when the XML is
    ''' written.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    ''' <summary>
    ''' TxnNumber, TimeCreated and TimeModified are filled from the row but are not written by
    ''' either builder here.
    ''' </summary>
    Public TxnNumber As String = ""
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    Public BillAddress_Addr1 As String = ""
    Public BillAddress_Addr2 As String = ""
    Public BillAddress_Addr3 As String = ""
    Public BillAddress_Addr4 As String = ""
    Public BillAddress_Addr5 As String = ""
    Public BillAddress_City As String = ""
    Public BillAddress_State As String = ""
    Public BillAddress_PostalCode As String = ""
    Public BillAddress_Country As String = ""
    Public BillAddress_Note As String = ""
    Public ShipAddress_Addr1 As String = ""
    Public ShipAddress_Addr2 As String = ""
    Public ShipAddress_Addr3 As String = ""
    Public ShipAddress_Addr4 As String = ""
    Public ShipAddress_Addr5 As String = ""
    Public ShipAddress_City As String = ""
    Public ShipAddress_State As String = ""
    Public ShipAddress_PostalCode As String = ""
    Public ShipAddress_Country As String = ""
    Public ShipAddress_Note As String = ""
    ''' <summary>
    ''' Flag fields such as IsPending, IsToBePrinted, IsToBeEmailed and IsTaxIncluded keep the raw
    ''' column text. They are passed through XmlBldr.QBFormatBoolean only when they are non-empty.
    ''' </summary>
    Public IsPending As String = ""
    Public CheckNumber As String = ""
    Public PaymentMethodRef_ListID As String = ""
    Public PaymentMethodRef_FullName As String = ""
    Public DueDate As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    Public ShipDate As String = ""
    Public ShipMethodRef_ListID As String = ""
    Public ShipMethodRef_FullName As String = ""
    Public FOB As String = ""
    ''' <summary>
    ''' Subtotal, the sales-tax percentage and total, TotalAmount and TotalAmountInHomeCurrency are
    ''' loaded from the row but are never emitted by the request builders below.
    ''' </summary>
    Public Subtotal As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxPercentage As String = ""
    Public SalesTaxTotal As String = ""
    Public TotalAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Sent only when it is non-empty, is not the exact text 0.00000, and parses as a Decimal.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public CustomerMsgRef_ListID As String = ""
    Public CustomerMsgRef_FullName As String = ""
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    Public IsTaxIncluded As String = ""
    Public CustSalesTaxCodeRef_ListID As String = ""
    Public CustSalesTaxCodeRef_FullName As String = ""
    Public DepositToAccountRef_ListID As String = ""
    Public DepositToAccountRef_FullName As String = ""
    ''' <summary>
    ''' Card input fields (CCTII_) and card result fields (CCTRI_) are emitted together as one
    ''' CreditCardTxnInfo block in BuildXml_AddRq, and only when both groups meet their
    ''' required-field tests. BuildXml_ModRq writes none of them.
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
    Public Other As String = ""
    ''' <summary>
    ''' The fifteen custom fields, UserData and Operation are read from the row but not written by
    ''' either builder here.
    ''' </summary>
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Stored in lower case by SetDataFromDB, so comparisons elsewhere can use lower-case literals.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies each named column of dr into the matching field, one column at a time in declaration
    ''' order. dr is late-bound, so each column is looked up by name when that line runs. A missing
    ''' column or a failed conversion throws and jumps to the catch block. Fields assigned before
    ''' the failure keep their new values, and the later ones keep whatever they held before.
    ''' Nothing is returned, so callers only learn of the failure through the log and NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try

            'Data taken from DB
            If IsDBNull(dr.Item("TxnID")) Then TxnID = "" Else TxnID = dr.Item("TxnID")
            ' Put into the shared gIDKEYUpdating straight after TxnID is read, so every later
            ' error message from this object, including one raised by the next column, names this
            ' receipt. If the TxnID column itself fails, the key still holds the previous record's
            ' value.
            gIDKEYUpdating = TxnID
            ' The same pattern repeats for every column: a DBNull becomes "", and any other value
            ' is assigned to the String field through implicit conversion. A date column therefore
            ' arrives as text in the runtime's default string format for dates.
            If IsDBNull(dr.Item("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr.Item("TimeCreated")
            If IsDBNull(dr.Item("TimeModified")) Then TimeModified = "" Else TimeModified = dr.Item("TimeModified")
            If IsDBNull(dr.Item("EditSequence")) Then EditSequence = "" Else EditSequence = dr.Item("EditSequence")
            If IsDBNull(dr.Item("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr.Item("TxnNumber")
            If IsDBNull(dr.Item("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr.Item("CustomerRef_ListID")
            If IsDBNull(dr.Item("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr.Item("CustomerRef_FullName")
            If IsDBNull(dr.Item("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr.Item("ClassRef_ListID")
            If IsDBNull(dr.Item("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr.Item("ClassRef_FullName")
            If IsDBNull(dr.Item("TemplateRef_ListID")) Then TemplateRef_ListID = "" Else TemplateRef_ListID = dr.Item("TemplateRef_ListID")
            If IsDBNull(dr.Item("TemplateRef_FullName")) Then TemplateRef_FullName = "" Else TemplateRef_FullName = dr.Item("TemplateRef_FullName")
            If IsDBNull(dr.Item("TxnDate")) Then TxnDate = "" Else TxnDate = dr.Item("TxnDate")
            If IsDBNull(dr.Item("RefNumber")) Then RefNumber = "" Else RefNumber = dr.Item("RefNumber")
            If IsDBNull(dr.Item("BillAddress_Addr1")) Then BillAddress_Addr1 = "" Else BillAddress_Addr1 = dr.Item("BillAddress_Addr1")
            If IsDBNull(dr.Item("BillAddress_Addr2")) Then BillAddress_Addr2 = "" Else BillAddress_Addr2 = dr.Item("BillAddress_Addr2")
            If IsDBNull(dr.Item("BillAddress_Addr3")) Then BillAddress_Addr3 = "" Else BillAddress_Addr3 = dr.Item("BillAddress_Addr3")
            If IsDBNull(dr.Item("BillAddress_Addr4")) Then BillAddress_Addr4 = "" Else BillAddress_Addr4 = dr.Item("BillAddress_Addr4")
            If IsDBNull(dr.Item("BillAddress_Addr5")) Then BillAddress_Addr5 = "" Else BillAddress_Addr5 = dr.Item("BillAddress_Addr5")
            If IsDBNull(dr.Item("BillAddress_City")) Then BillAddress_City = "" Else BillAddress_City = dr.Item("BillAddress_City")
            If IsDBNull(dr.Item("BillAddress_State")) Then BillAddress_State = "" Else BillAddress_State = dr.Item("BillAddress_State")
            If IsDBNull(dr.Item("BillAddress_PostalCode")) Then BillAddress_PostalCode = "" Else BillAddress_PostalCode = dr.Item("BillAddress_PostalCode")
            If IsDBNull(dr.Item("BillAddress_Country")) Then BillAddress_Country = "" Else BillAddress_Country = dr.Item("BillAddress_Country")
            If IsDBNull(dr.Item("BillAddress_Note")) Then BillAddress_Note = "" Else BillAddress_Note = dr.Item("BillAddress_Note")
            If IsDBNull(dr.Item("ShipAddress_Addr1")) Then ShipAddress_Addr1 = "" Else ShipAddress_Addr1 = dr.Item("ShipAddress_Addr1")
            If IsDBNull(dr.Item("ShipAddress_Addr2")) Then ShipAddress_Addr2 = "" Else ShipAddress_Addr2 = dr.Item("ShipAddress_Addr2")
            If IsDBNull(dr.Item("ShipAddress_Addr3")) Then ShipAddress_Addr3 = "" Else ShipAddress_Addr3 = dr.Item("ShipAddress_Addr3")
            If IsDBNull(dr.Item("ShipAddress_Addr4")) Then ShipAddress_Addr4 = "" Else ShipAddress_Addr4 = dr.Item("ShipAddress_Addr4")
            If IsDBNull(dr.Item("ShipAddress_Addr5")) Then ShipAddress_Addr5 = "" Else ShipAddress_Addr5 = dr.Item("ShipAddress_Addr5")
            If IsDBNull(dr.Item("ShipAddress_City")) Then ShipAddress_City = "" Else ShipAddress_City = dr.Item("ShipAddress_City")
            If IsDBNull(dr.Item("ShipAddress_State")) Then ShipAddress_State = "" Else ShipAddress_State = dr.Item("ShipAddress_State")
            If IsDBNull(dr.Item("ShipAddress_PostalCode")) Then ShipAddress_PostalCode = "" Else ShipAddress_PostalCode = dr.Item("ShipAddress_PostalCode")
            If IsDBNull(dr.Item("ShipAddress_Country")) Then ShipAddress_Country = "" Else ShipAddress_Country = dr.Item("ShipAddress_Country")
            If IsDBNull(dr.Item("ShipAddress_Note")) Then ShipAddress_Note = "" Else ShipAddress_Note = dr.Item("ShipAddress_Note")
            If IsDBNull(dr.Item("IsPending")) Then IsPending = "" Else IsPending = dr.Item("IsPending")
            If IsDBNull(dr.Item("CheckNumber")) Then CheckNumber = "" Else CheckNumber = dr.Item("CheckNumber")
            If IsDBNull(dr.Item("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr.Item("PaymentMethodRef_ListID")
            If IsDBNull(dr.Item("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr.Item("PaymentMethodRef_FullName")
            If IsDBNull(dr.Item("DueDate")) Then DueDate = "" Else DueDate = dr.Item("DueDate")
            If IsDBNull(dr.Item("SalesRepRef_ListID")) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr.Item("SalesRepRef_ListID")
            If IsDBNull(dr.Item("SalesRepRef_FullName")) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr.Item("SalesRepRef_FullName")
            If IsDBNull(dr.Item("ShipDate")) Then ShipDate = "" Else ShipDate = dr.Item("ShipDate")
            If IsDBNull(dr.Item("ShipMethodRef_ListID")) Then ShipMethodRef_ListID = "" Else ShipMethodRef_ListID = dr.Item("ShipMethodRef_ListID")
            If IsDBNull(dr.Item("ShipMethodRef_FullName")) Then ShipMethodRef_FullName = "" Else ShipMethodRef_FullName = dr.Item("ShipMethodRef_FullName")
            If IsDBNull(dr.Item("FOB")) Then FOB = "" Else FOB = dr.Item("FOB")
            If IsDBNull(dr.Item("Subtotal")) Then Subtotal = "" Else Subtotal = dr.Item("Subtotal")
            If IsDBNull(dr.Item("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr.Item("ItemSalesTaxRef_ListID")
            If IsDBNull(dr.Item("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr.Item("ItemSalesTaxRef_FullName")
            If IsDBNull(dr.Item("SalesTaxPercentage")) Then SalesTaxPercentage = "" Else SalesTaxPercentage = dr.Item("SalesTaxPercentage")
            If IsDBNull(dr.Item("SalesTaxTotal")) Then SalesTaxTotal = "" Else SalesTaxTotal = dr.Item("SalesTaxTotal")
            If IsDBNull(dr.Item("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr.Item("TotalAmount")
            If IsDBNull(dr.Item("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr.Item("CurrencyRef_ListID")
            If IsDBNull(dr.Item("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr.Item("CurrencyRef_FullName")
            If IsDBNull(dr.Item("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr.Item("ExchangeRate")
            If IsDBNull(dr.Item("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr.Item("TotalAmountInHomeCurrency")
            If IsDBNull(dr.Item("Memo")) Then Memo = "" Else Memo = dr.Item("Memo")
            If IsDBNull(dr.Item("CustomerMsgRef_ListID")) Then CustomerMsgRef_ListID = "" Else CustomerMsgRef_ListID = dr.Item("CustomerMsgRef_ListID")
            If IsDBNull(dr.Item("CustomerMsgRef_FullName")) Then CustomerMsgRef_FullName = "" Else CustomerMsgRef_FullName = dr.Item("CustomerMsgRef_FullName")
            If IsDBNull(dr.Item("IsToBePrinted")) Then IsToBePrinted = "" Else IsToBePrinted = dr.Item("IsToBePrinted")
            If IsDBNull(dr.Item("IsToBeEmailed")) Then IsToBeEmailed = "" Else IsToBeEmailed = dr.Item("IsToBeEmailed")
            If IsDBNull(dr.Item("IsTaxIncluded")) Then IsTaxIncluded = "" Else IsTaxIncluded = dr.Item("IsTaxIncluded")
            If IsDBNull(dr.Item("CustSalesTaxCodeRef_ListID")) Then CustSalesTaxCodeRef_ListID = "" Else CustSalesTaxCodeRef_ListID = dr.Item("CustSalesTaxCodeRef_ListID")
            If IsDBNull(dr.Item("CustSalesTaxCodeRef_FullName")) Then CustSalesTaxCodeRef_FullName = "" Else CustSalesTaxCodeRef_FullName = dr.Item("CustSalesTaxCodeRef_FullName")
            If IsDBNull(dr.Item("DepositToAccountRef_ListID")) Then DepositToAccountRef_ListID = "" Else DepositToAccountRef_ListID = dr.Item("DepositToAccountRef_ListID")
            If IsDBNull(dr.Item("DepositToAccountRef_FullName")) Then DepositToAccountRef_FullName = "" Else DepositToAccountRef_FullName = dr.Item("DepositToAccountRef_FullName")
            If IsDBNull(dr.Item("CCTII_CreditCardNumber")) Then CCTII_CreditCardNumber = "" Else CCTII_CreditCardNumber = dr.Item("CCTII_CreditCardNumber")
            If IsDBNull(dr.Item("CCTII_ExpirationMonth")) Then CCTII_ExpirationMonth = "" Else CCTII_ExpirationMonth = dr.Item("CCTII_ExpirationMonth")
            If IsDBNull(dr.Item("CCTII_ExpirationYear")) Then CCTII_ExpirationYear = "" Else CCTII_ExpirationYear = dr.Item("CCTII_ExpirationYear")
            If IsDBNull(dr.Item("CCTII_NameOnCard")) Then CCTII_NameOnCard = "" Else CCTII_NameOnCard = dr.Item("CCTII_NameOnCard")
            If IsDBNull(dr.Item("CCTII_CreditCardAddress")) Then CCTII_CreditCardAddress = "" Else CCTII_CreditCardAddress = dr.Item("CCTII_CreditCardAddress")
            If IsDBNull(dr.Item("CCTII_CreditCardPostalCode")) Then CCTII_CreditCardPostalCode = "" Else CCTII_CreditCardPostalCode = dr.Item("CCTII_CreditCardPostalCode")
            If IsDBNull(dr.Item("CCTII_CommercialCardCode")) Then CCTII_CommercialCardCode = "" Else CCTII_CommercialCardCode = dr.Item("CCTII_CommercialCardCode")
            If IsDBNull(dr.Item("CCTII_TransactionMode")) Then CCTII_TransactionMode = "" Else CCTII_TransactionMode = dr.Item("CCTII_TransactionMode")
            If IsDBNull(dr.Item("CCTII_CreditCardTxnType")) Then CCTII_CreditCardTxnType = "" Else CCTII_CreditCardTxnType = dr.Item("CCTII_CreditCardTxnType")
            If IsDBNull(dr.Item("CCTRI_ResultCode")) Then CCTRI_ResultCode = "" Else CCTRI_ResultCode = dr.Item("CCTRI_ResultCode")
            If IsDBNull(dr.Item("CCTRI_ResultMessage")) Then CCTRI_ResultMessage = "" Else CCTRI_ResultMessage = dr.Item("CCTRI_ResultMessage")
            If IsDBNull(dr.Item("CCTRI_CreditCardTransID")) Then CCTRI_CreditCardTransID = "" Else CCTRI_CreditCardTransID = dr.Item("CCTRI_CreditCardTransID")
            If IsDBNull(dr.Item("CCTRI_MerchantAccountNumber")) Then CCTRI_MerchantAccountNumber = "" Else CCTRI_MerchantAccountNumber = dr.Item("CCTRI_MerchantAccountNumber")
            If IsDBNull(dr.Item("CCTRI_AuthorizationCode")) Then CCTRI_AuthorizationCode = "" Else CCTRI_AuthorizationCode = dr.Item("CCTRI_AuthorizationCode")
            If IsDBNull(dr.Item("CCTRI_AVSStreet")) Then CCTRI_AVSStreet = "" Else CCTRI_AVSStreet = dr.Item("CCTRI_AVSStreet")
            If IsDBNull(dr.Item("CCTRI_AVSZip")) Then CCTRI_AVSZip = "" Else CCTRI_AVSZip = dr.Item("CCTRI_AVSZip")
            If IsDBNull(dr.Item("CCTRI_CardSecurityCodeMatch")) Then CCTRI_CardSecurityCodeMatch = "" Else CCTRI_CardSecurityCodeMatch = dr.Item("CCTRI_CardSecurityCodeMatch")
            If IsDBNull(dr.Item("CCTRI_ReconBatchID")) Then CCTRI_ReconBatchID = "" Else CCTRI_ReconBatchID = dr.Item("CCTRI_ReconBatchID")
            If IsDBNull(dr.Item("CCTRI_PaymentGroupingCode")) Then CCTRI_PaymentGroupingCode = "" Else CCTRI_PaymentGroupingCode = dr.Item("CCTRI_PaymentGroupingCode")
            If IsDBNull(dr.Item("CCTRI_PaymentStatus")) Then CCTRI_PaymentStatus = "" Else CCTRI_PaymentStatus = dr.Item("CCTRI_PaymentStatus")
            If IsDBNull(dr.Item("CCTRI_TxnAuthorizationTime")) Then CCTRI_TxnAuthorizationTime = "" Else CCTRI_TxnAuthorizationTime = dr.Item("CCTRI_TxnAuthorizationTime")
            If IsDBNull(dr.Item("CCTRI_TxnAuthorizationStamp")) Then CCTRI_TxnAuthorizationStamp = "" Else CCTRI_TxnAuthorizationStamp = dr.Item("CCTRI_TxnAuthorizationStamp")
            If IsDBNull(dr.Item("CCTRI_ClientTransID")) Then CCTRI_ClientTransID = "" Else CCTRI_ClientTransID = dr.Item("CCTRI_ClientTransID")
            If IsDBNull(dr.Item("Other")) Then Other = "" Else Other = dr.Item("Other")
            If IsDBNull(dr.Item("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr.Item("CustomField1")
            If IsDBNull(dr.Item("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr.Item("CustomField2")
            If IsDBNull(dr.Item("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr.Item("CustomField3")
            If IsDBNull(dr.Item("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr.Item("CustomField4")
            If IsDBNull(dr.Item("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr.Item("CustomField5")
            If IsDBNull(dr.Item("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr.Item("CustomField6")
            If IsDBNull(dr.Item("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr.Item("CustomField7")
            If IsDBNull(dr.Item("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr.Item("CustomField8")
            If IsDBNull(dr.Item("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr.Item("CustomField9")
            If IsDBNull(dr.Item("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr.Item("CustomField10")
            If IsDBNull(dr.Item("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr.Item("CustomField11")
            If IsDBNull(dr.Item("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr.Item("CustomField12")
            If IsDBNull(dr.Item("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr.Item("CustomField13")
            If IsDBNull(dr.Item("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr.Item("CustomField14")
            If IsDBNull(dr.Item("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr.Item("CustomField15")
            If IsDBNull(dr.Item("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr.Item("ExternalGUID")
            If IsDBNull(dr.Item("UserData")) Then UserData = "" Else UserData = dr.Item("UserData")
            ' Only Operation is normalised, using LCase. For example, a value of ADD is stored as
            ' add.
            If IsDBNull(dr.Item("Operation")) Then Operation = "" Else Operation = LCase(dr.Item("Operation"))
        Catch ex As Exception
            ' Logs the message together with the receipt key, then registers the error through
            ' NewError. The exception is not rethrown, so the caller continues with a partly
            ' filled object.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. " & "SalesReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceipt", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the validation errors for an add request as one string. No field is checked, so the
    ''' result is "" unless an exception occurs.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try

            Dim Err As String = ""

            Return Err

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. " & "SalesReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceipt", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' A non-empty result is read by callers as a failure, so returning the exception
            ' message makes an exception look like a validation error.
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' An update needs both the transaction id and the edit sequence. Each missing one adds its own
    ''' sentence, and an empty result means the record can be sent.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try

            Dim Err As String = ""

            ' Messages are joined without a separator. With both fields empty, the result is the
            ' TxnID sentence followed directly by the EditSequence sentence.
            If TxnID = "" Then
                Err &= "To update a SalesReceipt record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                Err &= "To update a SalesReceipt record, you have to provide a valid EditSequence."
            End If

            ' "" means the record passes. Any other text lists the problems found.
            Return Err

        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. " & "SalesReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceipt", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends the header elements of an add request to the shared builder in a fixed order. It
    ''' then optionally sorts the lines and lets each line add its own elements. Nothing here opens
    ''' or closes an enclosing request element; the builder must already be positioned inside one.
    ''' Returns "" on success or the exception message on failure, and in that case the builder may
    ''' hold a partial document.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            Dim decValue As Decimal = 0
            ' This is a local alias of the global builder, not a copy. Every CreateElement call
            ' writes into the shared document that the caller later sends.
            Dim XmlBldr As XMLBLDR = gXmlBuilder

            ' Reference aggregates follow one rule: the block is opened if either the id or the
            ' name is present, and ListID wins when both are. For example, ListID 80000001 with
            ' FullName Smith writes only ListID, while an empty ListID with FullName Smith writes
            ' only FullName.
            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then XmlBldr.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then XmlBldr.CreateElement("FullName", CustomerRef_FullName)
                XmlBldr.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then XmlBldr.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then XmlBldr.CreateElement("FullName", ClassRef_FullName)
                XmlBldr.EndAggregate("ClassRef")
            End If

            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then XmlBldr.CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then XmlBldr.CreateElement("FullName", TemplateRef_FullName)
                XmlBldr.EndAggregate("TemplateRef")
            End If

            ' Dates are written only if QBFormatDate returns a non-empty string, so a value it
            ' cannot format is silently dropped rather than sent as raw text.
            If TxnDate <> "" Then
                ' QBFormatDate is called twice, once to test and once to write, so it must return
                ' the same result for the same input.
                If XmlBldr.QBFormatDate(TxnDate) <> "" Then XmlBldr.CreateElement("TxnDate", XmlBldr.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then
                XmlBldr.CreateElement("RefNumber", RefNumber)
            End If

            ' The address block is opened if any one of its fields is non-empty, and then only the
            ' non-empty fields are written inside it. A receipt with only City filled still
            ' produces a BillAddress aggregate containing a single City element.
            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_State <> "" Or BillAddress_PostalCode <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                XmlBldr.OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then XmlBldr.CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then XmlBldr.CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then XmlBldr.CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then XmlBldr.CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then XmlBldr.CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then XmlBldr.CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then XmlBldr.CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then XmlBldr.CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then XmlBldr.CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then XmlBldr.CreateElement("Note", BillAddress_Note)
                XmlBldr.EndAggregate("BillAddress")
            End If

            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                XmlBldr.OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then XmlBldr.CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then XmlBldr.CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then XmlBldr.CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then XmlBldr.CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then XmlBldr.CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then XmlBldr.CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then XmlBldr.CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then XmlBldr.CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then XmlBldr.CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then XmlBldr.CreateElement("Note", ShipAddress_Note)
                XmlBldr.EndAggregate("ShipAddress")
            End If

            ' The flag text goes through QBFormatBoolean before it is written. An empty flag is
            ' omitted instead of being sent as false.
            If IsPending <> "" Then XmlBldr.CreateElement("IsPending", XmlBldr.QBFormatBoolean(IsPending))
            If CheckNumber <> "" Then XmlBldr.CreateElement("CheckNumber", CheckNumber)

            If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("PaymentMethodRef", "", "", "")
                If PaymentMethodRef_ListID <> "" Then XmlBldr.CreateElement("ListID", PaymentMethodRef_ListID)
                If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then XmlBldr.CreateElement("FullName", PaymentMethodRef_FullName)
                XmlBldr.EndAggregate("PaymentMethodRef")
            End If

            If DueDate <> "" Then
                If XmlBldr.QBFormatDate(DueDate) <> "" Then XmlBldr.CreateElement("DueDate", XmlBldr.QBFormatDate(DueDate))
            End If

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then XmlBldr.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then XmlBldr.CreateElement("FullName", SalesRepRef_FullName)
                XmlBldr.EndAggregate("SalesRepRef")
            End If

            If ShipDate <> "" Then
                If XmlBldr.QBFormatDate(ShipDate) <> "" Then XmlBldr.CreateElement("ShipDate", XmlBldr.QBFormatDate(ShipDate))
            End If

            If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("ShipMethodRef", "", "", "")
                If ShipMethodRef_ListID <> "" Then XmlBldr.CreateElement("ListID", ShipMethodRef_ListID)
                If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then XmlBldr.CreateElement("FullName", ShipMethodRef_FullName)
                XmlBldr.EndAggregate("ShipMethodRef")
            End If

            ' FOB, Memo and CheckNumber are plain text and are written unchanged when present.
            If FOB <> "" Then XmlBldr.CreateElement("FOB", FOB)

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then XmlBldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then XmlBldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                XmlBldr.EndAggregate("ItemSalesTaxRef")
            End If

            If Memo <> "" Then XmlBldr.CreateElement("Memo", Memo)

            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then XmlBldr.CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then XmlBldr.CreateElement("FullName", CustomerMsgRef_FullName)
                XmlBldr.EndAggregate("CustomerMsgRef")
            End If

            If IsToBePrinted <> "" Then XmlBldr.CreateElement("IsToBePrinted", XmlBldr.QBFormatBoolean(IsToBePrinted))
            If IsToBeEmailed <> "" Then XmlBldr.CreateElement("IsToBeEmailed", XmlBldr.QBFormatBoolean(IsToBeEmailed))

            'Although the required version for certain countries is 13, CA, UK and AU support this field in earlier versions as well
            If (gQBAU Or gQBCA Or gQBUK) Then
                ' IsTaxIncluded is written only when one of the gQBAU, gQBCA or gQBUK flags is
                ' set, per the note above. For any other edition, the field is dropped even if it
                ' has a value.
                If IsTaxIncluded <> "" Then XmlBldr.CreateElement("IsTaxIncluded", XmlBldr.QBFormatBoolean(IsTaxIncluded))
            End If

            ' The field prefix is CustSalesTaxCodeRef, but the element written is
            ' CustomerSalesTaxCodeRef. Renaming the fields must not change this tag.
            If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                If CustSalesTaxCodeRef_ListID <> "" Then XmlBldr.CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then XmlBldr.CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                XmlBldr.EndAggregate("CustomerSalesTaxCodeRef")
            End If

            If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("DepositToAccountRef", "", "", "")
                If DepositToAccountRef_ListID <> "" Then XmlBldr.CreateElement("ListID", DepositToAccountRef_ListID)
                If DepositToAccountRef_FullName <> "" And DepositToAccountRef_ListID = "" Then XmlBldr.CreateElement("FullName", DepositToAccountRef_FullName)
                XmlBldr.EndAggregate("DepositToAccountRef")
            End If

            ' Part 1 counts as complete only when card number, expiry month, expiry year and name
            ' on card are all non-empty.
            Dim bIncludeCCTII_Part1 As Boolean = False
            If CCTII_CreditCardNumber <> "" And CCTII_ExpirationMonth <> "" And CCTII_ExpirationYear <> "" And CCTII_NameOnCard <> "" Then bIncludeCCTII_Part1 = True
            Dim bIncludeCCTRI_Part2 As Boolean = False
            ' Part 2 requires six result fields: result code, result message, transaction id,
            ' merchant account number, payment status and authorization stamp. If any one is
            ' empty, the whole card block is skipped.
            If CCTRI_ResultCode <> "" And CCTRI_ResultMessage <> "" And CCTRI_CreditCardTransID <> "" And CCTRI_MerchantAccountNumber <> "" And CCTRI_PaymentStatus <> "" And CCTRI_TxnAuthorizationStamp <> "" Then bIncludeCCTRI_Part2 = True

            ' Card data is written only when Preferences.IsPersonalDataAccessAllowed is True.
            ' Otherwise every card field is left out, whatever it holds.
            If Preferences.IsPersonalDataAccessAllowed = True Then
                ' Both parts must be complete. With all input fields but an empty
                ' CCTRI_PaymentStatus, no CreditCardTxnInfo element is produced at all.
                If bIncludeCCTII_Part1 And bIncludeCCTRI_Part2 Then
                    XmlBldr.OpenAggregateOnly("CreditCardTxnInfo", "", "", "")

                    ' Inside the block, the optional input fields (address, postal code,
                    ' commercial card code, transaction mode and type) are added only when
                    ' present.
                    XmlBldr.OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                    If CCTII_CreditCardNumber <> "" Then XmlBldr.CreateElement("CreditCardNumber", CCTII_CreditCardNumber)
                    If CCTII_ExpirationMonth <> "" Then XmlBldr.CreateElement("ExpirationMonth", CCTII_ExpirationMonth)
                    If CCTII_ExpirationYear <> "" Then XmlBldr.CreateElement("ExpirationYear", CCTII_ExpirationYear)
                    If CCTII_NameOnCard <> "" Then XmlBldr.CreateElement("NameOnCard", CCTII_NameOnCard)
                    If CCTII_CreditCardAddress <> "" Then XmlBldr.CreateElement("CreditCardAddress", CCTII_CreditCardAddress)
                    If CCTII_CreditCardPostalCode <> "" Then XmlBldr.CreateElement("CreditCardPostalCode", CCTII_CreditCardPostalCode)
                    If CCTII_CommercialCardCode <> "" Then XmlBldr.CreateElement("CommercialCardCode", CCTII_CommercialCardCode)
                    If CCTII_TransactionMode <> "" Then XmlBldr.CreateElement("TransactionMode", CCTII_TransactionMode)
                    If CCTII_CreditCardTxnType <> "" Then XmlBldr.CreateElement("CreditCardTxnType", CCTII_CreditCardTxnType)
                    XmlBldr.EndAggregate("CreditCardTxnInputInfo")

                    ' The result fields follow in their own aggregate, and the optional ones are
                    ' again skipped when empty.
                    XmlBldr.OpenAggregateOnly("CreditCardTxnResultInfo", "", "", "")
                    If CCTRI_ResultCode <> "" Then XmlBldr.CreateElement("ResultCode", CCTRI_ResultCode)
                    If CCTRI_ResultMessage <> "" Then XmlBldr.CreateElement("ResultMessage", CCTRI_ResultMessage)
                    If CCTRI_CreditCardTransID <> "" Then XmlBldr.CreateElement("CreditCardTransID", CCTRI_CreditCardTransID)
                    If CCTRI_MerchantAccountNumber <> "" Then XmlBldr.CreateElement("MerchantAccountNumber", CCTRI_MerchantAccountNumber)
                    If CCTRI_AuthorizationCode <> "" Then XmlBldr.CreateElement("AuthorizationCode", CCTRI_AuthorizationCode)
                    If CCTRI_AVSStreet <> "" Then XmlBldr.CreateElement("AVSStreet", CCTRI_AVSStreet)
                    If CCTRI_AVSZip <> "" Then XmlBldr.CreateElement("AVSZip", CCTRI_AVSZip)
                    If CCTRI_CardSecurityCodeMatch <> "" Then XmlBldr.CreateElement("CardSecurityCodeMatch", CCTRI_CardSecurityCodeMatch)
                    If CCTRI_ReconBatchID <> "" Then XmlBldr.CreateElement("ReconBatchID", CCTRI_ReconBatchID)
                    If CCTRI_PaymentGroupingCode <> "" Then XmlBldr.CreateElement("PaymentGroupingCode", CCTRI_PaymentGroupingCode)
                    If CCTRI_PaymentStatus <> "" Then XmlBldr.CreateElement("PaymentStatus", CCTRI_PaymentStatus)
                    If CCTRI_TxnAuthorizationTime <> "" Then
                        ' The authorization time is formatted with QBFormatDateTime and dropped if
                        ' that returns "", in the same way as the date fields.
                        If XmlBldr.QBFormatDateTime(CCTRI_TxnAuthorizationTime) <> "" Then XmlBldr.CreateElement("TxnAuthorizationTime", XmlBldr.QBFormatDateTime(CCTRI_TxnAuthorizationTime))
                    End If
                    If CCTRI_TxnAuthorizationStamp <> "" Then XmlBldr.CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                    If CCTRI_ClientTransID <> "" Then XmlBldr.CreateElement("ClientTransID", CCTRI_ClientTransID)
                    XmlBldr.EndAggregate("CreditCardTxnResultInfo")

                    ' This closes the outer aggregate opened above, so that the two inner
                    ' aggregates sit inside it.
                    XmlBldr.EndAggregate("CreditCardTxnInfo")
                End If
            End If

            ' Other is written as text. It is followed by ExchangeRate, then ExternalGUID, and
            ' then the lines.
            If Other <> "" Then XmlBldr.CreateElement("Other", Other)
            ' The zero filter compares text, so only the exact string 0.00000 is skipped. A value
            ' such as 0 parses and is written. Decimal.TryParse uses the current culture, so a
            ' rate typed with a different decimal separator can fail to parse and be left out.
            If ExchangeRate <> "" And ExchangeRate <> "0.00000" Then
                If Decimal.TryParse(ExchangeRate, decValue) = True Then
                    ' The value is parsed again here instead of reusing decValue. This is the same
                    ' result, since TryParse has already succeeded.
                    XmlBldr.CreateElement("ExchangeRate", XmlBldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
            End If

            ' ExternalGUID is written only by the add request. BuildXml_ModRq leaves it out.
            If ExternalGUID <> "" Then XmlBldr.CreateElement("ExternalGUID", ExternalGUID)

            'code to order salesreceiptlinRet and salesreceiptLineGroupRet by SeqNum in ascending order
            'to obtain the seq of the lines when requesting in quickbooks
            If gSortRecordsBySeqNum = True Then SortSalesReceiptLineRetBySeqNum()

            ' When gSortRecordsBySeqNum is set, the list is first reordered by SeqNum with flagged
            ' lines moved to the end. Each line then adds its own content, in list order, after
            ' all the header elements. The string each line call returns is not checked.
            For Each salesReceiptLineRet As SalesReceiptLineRet In salesReceiptLineRetList
                salesReceiptLineRet.BuildXml_AddRq()
            Next

            ' Clears only the local alias. gXmlBuilder itself keeps the document that was built.
            XmlBldr = Nothing
            ' Assigning to the function name sets the return value. Execution reaches End
            ' Function, and the caller receives "" to signal success.
            BuildXml_AddRq = ""
        Catch ex As Exception
            ' Logged under the method name BuildXmlAddRq, with no underscore, which is the name to
            ' search for in the log.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. " & "SalesReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceipt", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' A non-empty return tells the caller the build failed. Elements written before the
            ' exception stay in the shared builder.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds an update request with the same header layout as the add request. It starts with
    ''' TxnID and EditSequence, skips dates that hold the literal 0001-01-01 00:00:00, and writes no
    ''' card block and no ExternalGUID. It then optionally sorts the lines and calls each line's
    ''' update builder. Returns "" on success or the exception message.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try

            ' This refers to the same shared builder as BuildXml_AddRq, so the caller has to start
            ' a new request before calling this method.
            Dim XmlBldr As XMLBLDR = gXmlBuilder

            ' TxnID and EditSequence come first and are only written when present.
            ' CheckBeforeSend_ModRq is the step that reports them as missing.
            If TxnID <> "" Then XmlBldr.CreateElement("TxnID", TxnID)

            If EditSequence <> "" Then
                XmlBldr.CreateElement("EditSequence", EditSequence)
            End If

            If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("CustomerRef", "", "", "")
                If CustomerRef_ListID <> "" Then XmlBldr.CreateElement("ListID", CustomerRef_ListID)
                If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then XmlBldr.CreateElement("FullName", CustomerRef_FullName)
                XmlBldr.EndAggregate("CustomerRef")
            End If

            If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("ClassRef", "", "", "")
                If ClassRef_ListID <> "" Then XmlBldr.CreateElement("ListID", ClassRef_ListID)
                If ClassRef_FullName <> "" And ClassRef_ListID = "" Then XmlBldr.CreateElement("FullName", ClassRef_FullName)
                XmlBldr.EndAggregate("ClassRef")
            End If

            If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("TemplateRef", "", "", "")
                If TemplateRef_ListID <> "" Then XmlBldr.CreateElement("ListID", TemplateRef_ListID)
                If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then XmlBldr.CreateElement("FullName", TemplateRef_FullName)
                XmlBldr.EndAggregate("TemplateRef")
            End If

            If TxnDate <> "" Then
                ' An extra filter drops the literal text 0001-01-01 00:00:00 even if it formats,
                ' so a database placeholder date is not sent as a real change. Any other spelling
                ' of that date is still written.
                If XmlBldr.QBFormatDate(TxnDate) <> "" And TxnDate <> "0001-01-01 00:00:00" Then XmlBldr.CreateElement("TxnDate", XmlBldr.QBFormatDate(TxnDate))
            End If

            If RefNumber <> "" Then
                XmlBldr.CreateElement("RefNumber", RefNumber)
            End If

            If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_State <> "" Or BillAddress_PostalCode <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                XmlBldr.OpenAggregateOnly("BillAddress", "", "", "")
                If BillAddress_Addr1 <> "" Then XmlBldr.CreateElement("Addr1", BillAddress_Addr1)
                If BillAddress_Addr2 <> "" Then XmlBldr.CreateElement("Addr2", BillAddress_Addr2)
                If BillAddress_Addr3 <> "" Then XmlBldr.CreateElement("Addr3", BillAddress_Addr3)
                If BillAddress_Addr4 <> "" Then XmlBldr.CreateElement("Addr4", BillAddress_Addr4)
                If BillAddress_Addr5 <> "" Then XmlBldr.CreateElement("Addr5", BillAddress_Addr5)
                If BillAddress_City <> "" Then XmlBldr.CreateElement("City", BillAddress_City)
                If BillAddress_State <> "" Then XmlBldr.CreateElement("State", BillAddress_State)
                If BillAddress_PostalCode <> "" Then XmlBldr.CreateElement("PostalCode", BillAddress_PostalCode)
                If BillAddress_Country <> "" Then XmlBldr.CreateElement("Country", BillAddress_Country)
                If BillAddress_Note <> "" Then XmlBldr.CreateElement("Note", BillAddress_Note)
                XmlBldr.EndAggregate("BillAddress")
            End If

            If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                XmlBldr.OpenAggregateOnly("ShipAddress", "", "", "")
                If ShipAddress_Addr1 <> "" Then XmlBldr.CreateElement("Addr1", ShipAddress_Addr1)
                If ShipAddress_Addr2 <> "" Then XmlBldr.CreateElement("Addr2", ShipAddress_Addr2)
                If ShipAddress_Addr3 <> "" Then XmlBldr.CreateElement("Addr3", ShipAddress_Addr3)
                If ShipAddress_Addr4 <> "" Then XmlBldr.CreateElement("Addr4", ShipAddress_Addr4)
                If ShipAddress_Addr5 <> "" Then XmlBldr.CreateElement("Addr5", ShipAddress_Addr5)
                If ShipAddress_City <> "" Then XmlBldr.CreateElement("City", ShipAddress_City)
                If ShipAddress_State <> "" Then XmlBldr.CreateElement("State", ShipAddress_State)
                If ShipAddress_PostalCode <> "" Then XmlBldr.CreateElement("PostalCode", ShipAddress_PostalCode)
                If ShipAddress_Country <> "" Then XmlBldr.CreateElement("Country", ShipAddress_Country)
                If ShipAddress_Note <> "" Then XmlBldr.CreateElement("Note", ShipAddress_Note)
                XmlBldr.EndAggregate("ShipAddress")
            End If

            If IsPending <> "" Then XmlBldr.CreateElement("IsPending", XmlBldr.QBFormatBoolean(IsPending))
            If CheckNumber <> "" Then XmlBldr.CreateElement("CheckNumber", CheckNumber)

            If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("PaymentMethodRef", "", "", "")
                If PaymentMethodRef_ListID <> "" Then XmlBldr.CreateElement("ListID", PaymentMethodRef_ListID)
                If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then XmlBldr.CreateElement("FullName", PaymentMethodRef_FullName)
                XmlBldr.EndAggregate("PaymentMethodRef")
            End If

            If DueDate <> "" Then
                ' DueDate uses the same placeholder filter as TxnDate.
                If XmlBldr.QBFormatDate(DueDate) <> "" And DueDate <> "0001-01-01 00:00:00" Then XmlBldr.CreateElement("DueDate", XmlBldr.QBFormatDate(DueDate))
            End If

            If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("SalesRepRef", "", "", "")
                If SalesRepRef_ListID <> "" Then XmlBldr.CreateElement("ListID", SalesRepRef_ListID)
                If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then XmlBldr.CreateElement("FullName", SalesRepRef_FullName)
                XmlBldr.EndAggregate("SalesRepRef")
            End If

            If ShipDate <> "" Then
                ' ShipDate uses the same placeholder filter, which BuildXml_AddRq does not apply.
                If XmlBldr.QBFormatDate(ShipDate) <> "" And ShipDate <> "0001-01-01 00:00:00" Then XmlBldr.CreateElement("ShipDate", XmlBldr.QBFormatDate(ShipDate))
            End If

            If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("ShipMethodRef", "", "", "")
                If ShipMethodRef_ListID <> "" Then XmlBldr.CreateElement("ListID", ShipMethodRef_ListID)
                If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then XmlBldr.CreateElement("FullName", ShipMethodRef_FullName)
                XmlBldr.EndAggregate("ShipMethodRef")
            End If

            If FOB <> "" Then XmlBldr.CreateElement("FOB", FOB)

            If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                If ItemSalesTaxRef_ListID <> "" Then XmlBldr.CreateElement("ListID", ItemSalesTaxRef_ListID)
                If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then XmlBldr.CreateElement("FullName", ItemSalesTaxRef_FullName)
                XmlBldr.EndAggregate("ItemSalesTaxRef")
            End If

            If Memo <> "" Then XmlBldr.CreateElement("Memo", Memo)

            If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("CustomerMsgRef", "", "", "")
                If CustomerMsgRef_ListID <> "" Then XmlBldr.CreateElement("ListID", CustomerMsgRef_ListID)
                If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then XmlBldr.CreateElement("FullName", CustomerMsgRef_FullName)
                XmlBldr.EndAggregate("CustomerMsgRef")
            End If

            If IsToBePrinted <> "" Then XmlBldr.CreateElement("IsToBePrinted", XmlBldr.QBFormatBoolean(IsToBePrinted))
            If IsToBeEmailed <> "" Then XmlBldr.CreateElement("IsToBeEmailed", XmlBldr.QBFormatBoolean(IsToBeEmailed))

            ' The same edition rule as in the add request: IsTaxIncluded is sent only for the AU,
            ' CA or UK flags.
            If (gQBAU Or gQBCA Or gQBUK) Then
                If IsTaxIncluded <> "" Then XmlBldr.CreateElement("IsTaxIncluded", XmlBldr.QBFormatBoolean(IsTaxIncluded))
            End If

            If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                If CustSalesTaxCodeRef_ListID <> "" Then XmlBldr.CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then XmlBldr.CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                XmlBldr.EndAggregate("CustomerSalesTaxCodeRef")
            End If

            If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                XmlBldr.OpenAggregateOnly("DepositToAccountRef", "", "", "")
                If DepositToAccountRef_ListID <> "" Then XmlBldr.CreateElement("ListID", DepositToAccountRef_ListID)
                If DepositToAccountRef_FullName <> "" And DepositToAccountRef_ListID = "" Then XmlBldr.CreateElement("FullName", DepositToAccountRef_FullName)
                XmlBldr.EndAggregate("DepositToAccountRef")
            End If

            ' decValue is only the out target for TryParse. The value that is written comes from
            ' the second parse.
            Dim decValue As Decimal = 0

            If Other <> "" Then XmlBldr.CreateElement("Other", Other)
            ' The same text-based zero filter and parse check as in the add request.
            If ExchangeRate <> "" And ExchangeRate <> "0.00000" Then
                If Decimal.TryParse(ExchangeRate, decValue) = True Then
                    XmlBldr.CreateElement("ExchangeRate", XmlBldr.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
            End If

            'code to order salesreceiptlinRet and salesreceiptLineGroupRet by SeqNum in ascending order
            'to obtain the seq of the lines when requesting in quickbooks
            If gSortRecordsBySeqNum = True Then SortSalesReceiptLineRetBySeqNum()

            ' Each line's BuildXml_ModRq is called in list order, after the optional sort, and its
            ' returned string is not checked.
            For Each salesReceiptLineRet As SalesReceiptLineRet In salesReceiptLineRetList
                salesReceiptLineRet.BuildXml_ModRq()
            Next

            ' Drops the local alias. The shared builder keeps its content for the caller.
            XmlBldr = Nothing
            ' Returns "" to mark success. The catch below returns the exception message instead.
            BuildXml_ModRq = ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. " & "SalesReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceipt", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' The partial header written before the exception stays in gXmlBuilder.
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Reorders salesReceiptLineRetList by SeqNum, ascending, and moves every line whose SeqNum is
    ''' -1 or whose TxnLineID is "-1" to the end. Lines keep their sorted order within each of the
    ''' two groups.
    ''' </summary>
    Private Sub SortSalesReceiptLineRetBySeqNum() 'sorting function
        Try

            Dim sortedlines As New List(Of SalesReceiptLineRet)

            ' OrderBy is a stable sort, so lines with equal SeqNum keep their original relative
            ' order. For example, SeqNum values 3, -1, 1 on lines a, b, c sort to b, c, a.
            sortedlines = salesReceiptLineRetList.OrderBy(Function(SalesReceiptLineRet) SalesReceiptLineRet.SeqNum).ToList()

            ' The field now points to a new empty list before it is refilled. If an exception
            ' happened between here and the end, the receipt would be left with only some of its
            ' lines.
            salesReceiptLineRetList = New List(Of SalesReceiptLineRet)

            For Each SalesReceiptLineRet As SalesReceiptLineRet In sortedlines
                ' The first pass keeps the lines with a real SeqNum and TxnLineID. In the example
                ' above, this adds c and then a.
                If SalesReceiptLineRet.SeqNum <> -1 And SalesReceiptLineRet.TxnLineID <> "-1" Then
                    salesReceiptLineRetList.Add(SalesReceiptLineRet)
                End If
            Next

            For Each SalesReceiptLineRet As SalesReceiptLineRet In sortedlines
                ' The second pass appends the flagged lines after them, so the example ends as c,
                ' a, b. Every line lands in exactly one of the two passes, because the two
                ' conditions are exact opposites.
                If SalesReceiptLineRet.SeqNum = -1 Or SalesReceiptLineRet.TxnLineID = "-1" Then
                    salesReceiptLineRetList.Add(SalesReceiptLineRet)
                End If
            Next

        Catch ex As Exception
            ' The logged method name reads SortCreditMemoLineRetBySeqNum, while NewError records
            ' SortSalesReceiptLineRetBySeqNum. Both refer to this method.
            glog.LogEntry(gError, ex.Message & ". Method: SortCreditMemoLineRetBySeqNum. " & "SalesReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceipt", "SortSalesReceiptLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

End Class
