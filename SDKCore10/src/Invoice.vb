''' <summary>
''' One invoice header and its child lists, loaded from a database row and written out as add or
''' update request XML through gXmlBuilder. Errors are logged and recorded under the key in
''' gIDKEYUpdating.
''' </summary>
Public Class Invoice
#Region "Invoice Properties"
    ''' <summary>
    ''' These lists are written out by the build methods, and an empty list adds nothing. The two
    ''' lists that have sort methods are reordered in place when gSortRecordsBySeqNum is set.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' The only list that is written by both build methods and also checked by
    ''' CheckBeforeSend_ModRq. SortInvoiceLineRetBySeqNum assigns a new list to this field. Code
    ''' that kept a reference to the old list therefore sees neither the new order nor later
    ''' additions.
    ''' </summary>
    Public invoiceLineRetList As New List(Of InvoiceLineRet)
    Public invoiceLineGroupRetList As New List(Of InvoiceLineGroupRet)
    ''' <summary>
    ''' Each entry writes itself through its own BuildXml_AddRq, in both the add and the update
    ''' request. Its output follows the header fields and any LinkToTxnID elements, and comes before
    ''' the lines. Nothing here sorts this list, so credits go out in the order they were added.
    ''' </summary>
    Public setCreditList As New List(Of SetCredit)

    ''' <summary>
    ''' Every field is a String. "" means "not set", and the build methods never write an element
    ''' for it.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Needed together with TxnID for an update. CheckBeforeSend_ModRq rejects the invoice when
    ''' either one is empty, and BuildXml_ModRq writes it straight after TxnID. The add request
    ''' never writes it.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' The customer reference pair. For this pair and every other *_ListID / *_FullName pair, the
    ''' build methods write ListID whenever it is filled. They fall back to FullName only when
    ''' ListID is empty, so FullName has no effect whenever both are set.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    ''' <summary>
    ''' TxnDate, DueDate and ShipDate hold text that is passed to QBFormatDate only at build time.
    ''' Nothing checks the date format when the row is loaded.
    ''' </summary>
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
    ''' The Is* flags are held as text and converted by QBFormatBoolean only when an element is
    ''' written. Of these flags, only IsTaxIncluded also depends on the region settings.
    ''' </summary>
    Public IsPending As String = ""
    Public IsFinanceCharge As String = ""
    Public PONumber As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public DueDate As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    Public FOB As String = ""
    Public ShipDate As String = ""
    Public ShipMethodRef_ListID As String = ""
    Public ShipMethodRef_FullName As String = ""
    Public Subtotal As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxPercentage As String = ""
    Public SalesTaxTotal As String = ""
    Public AppliedAmount As String = ""
    Public BalanceRemaining As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Parsed with Decimal.Parse at build time. Text that does not parse as a number in the current
    ''' culture makes the whole build return an error message.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public BalRemainingInHomeCurrency As String = ""
    Public Memo As String = ""
    Public IsPaid As String = ""
    Public CustomerMsgRef_ListID As String = ""
    Public CustomerMsgRef_FullName As String = ""
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    Public IsTaxIncluded As String = ""
    Public CustSalesTaxCodeRef_ListID As String = ""
    Public CustSalesTaxCodeRef_FullName As String = ""
    Public SuggestedDiscountAmount As String = ""
    Public SuggestedDiscountDate As String = ""
    Public Other As String = ""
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
    ''' <summary>
    ''' Written only by BuildXml_AddRq, as plain text with no format check in this class.
    ''' </summary>
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    ''' <summary>
    ''' Holds the lowercased value from the Operation column.
    ''' </summary>
    Public Operation As String = ""
#End Region

#Region "Methods"
    ''' <summary>
    ''' Copies one row into the fields. The row must have every column named below. DBNull becomes
    ''' "", which the build methods treat as "not set" and leave out of the XML. dr is late-bound,
    ''' so any object that can be indexed by column name works.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' Every column follows the same pattern: DBNull gives "", and any other value is assigned
        ' straight to a String field. That assignment is a late-bound implicit conversion, which
        ' VB permits only with Option Strict Off. A number or Boolean column therefore arrives as
        ' its text form in the current culture. For example, a Boolean True becomes "True".
        Try
            ' dr is indexed twice for each column, once for the DBNull test and once for the
            ' value. A column name the row lacks throws at the first index, so execution jumps to
            ' the Catch before the field is touched.
            If (IsDBNull(dr("TxnID"))) Then
                TxnID = ""
            Else
                ' If this conversion fails, TxnID keeps its previous value. CheckBeforeSend_ModRq
                ' and BuildXml_ModRq would then work with the earlier invoice's TxnID.
                TxnID = dr("TxnID")
            End If

            ' Set straight after TxnID so that every error logged later in this method, and in the
            ' check and build methods, names this invoice. If reading TxnID itself fails, the key
            ' from the previous invoice is still in place and gets logged.
            gIDKEYUpdating = TxnID

            If (IsDBNull(dr("TimeCreated"))) Then
                TimeCreated = ""
            Else
                TimeCreated = dr("TimeCreated")
            End If

            If (IsDBNull(dr("TimeModified"))) Then
                TimeModified = ""
            Else
                TimeModified = dr("TimeModified")
            End If

            If (IsDBNull(dr("EditSequence"))) Then
                EditSequence = ""
            Else
                ' Copied exactly as read. This class does not trim or reformat it before
                ' BuildXml_ModRq hands it to CreateElement.
                EditSequence = dr("EditSequence")
            End If

            If (IsDBNull(dr("TxnNumber"))) Then
                TxnNumber = ""
            Else
                TxnNumber = dr("TxnNumber")
            End If

            If (IsDBNull(dr("CustomerRef_ListID"))) Then
                CustomerRef_ListID = ""
            Else
                ' These are the two fields that CheckBeforeSend_AddRq tests. A row with both
                ' customer columns NULL loads without error, but the add check then rejects it.
                CustomerRef_ListID = dr("CustomerRef_ListID")
            End If

            If (IsDBNull(dr("CustomerRef_FullName"))) Then
                CustomerRef_FullName = ""
            Else
                CustomerRef_FullName = dr("CustomerRef_FullName")
            End If

            If (IsDBNull(dr("ClassRef_ListID"))) Then
                ClassRef_ListID = ""
            Else
                ClassRef_ListID = dr("ClassRef_ListID")
            End If

            If (IsDBNull(dr("ClassRef_FullName"))) Then
                ClassRef_FullName = ""
            Else
                ClassRef_FullName = dr("ClassRef_FullName")
            End If

            If (IsDBNull(dr("ARAccountRef_ListID"))) Then
                ARAccountRef_ListID = ""
            Else
                ARAccountRef_ListID = dr("ARAccountRef_ListID")
            End If

            If (IsDBNull(dr("ARAccountRef_FullName"))) Then
                ARAccountRef_FullName = ""
            Else
                ARAccountRef_FullName = dr("ARAccountRef_FullName")
            End If

            If (IsDBNull(dr("TemplateRef_ListID"))) Then
                TemplateRef_ListID = ""
            Else
                TemplateRef_ListID = dr("TemplateRef_ListID")
            End If

            If (IsDBNull(dr("TemplateRef_FullName"))) Then
                TemplateRef_FullName = ""
            Else
                TemplateRef_FullName = dr("TemplateRef_FullName")
            End If

            If (IsDBNull(dr("TxnDate"))) Then
                TxnDate = ""
            Else
                ' A date column reaches TxnDate as its culture-dependent text form. The text that
                ' QBFormatDate receives later is whatever this conversion produced.
                TxnDate = dr("TxnDate")
            End If


            If (IsDBNull(dr("RefNumber"))) Then
                RefNumber = ""
            Else
                ' Written as plain text in both requests. This class applies no length or format
                ' check to it.
                RefNumber = dr("RefNumber")
            End If

            If (IsDBNull(dr("BillAddress_Addr1"))) Then
                BillAddress_Addr1 = ""
            Else
                ' Each of the ten BillAddress columns is read separately. A value in any single
                ' one of them is enough for the build methods to open the BillAddress aggregate.
                BillAddress_Addr1 = dr("BillAddress_Addr1")
            End If

            If (IsDBNull(dr("BillAddress_Addr2"))) Then
                BillAddress_Addr2 = ""
            Else
                BillAddress_Addr2 = dr("BillAddress_Addr2")
            End If

            If (IsDBNull(dr("BillAddress_Addr3"))) Then
                BillAddress_Addr3 = ""
            Else
                BillAddress_Addr3 = dr("BillAddress_Addr3")
            End If

            If (IsDBNull(dr("BillAddress_Addr4"))) Then
                BillAddress_Addr4 = ""
            Else
                BillAddress_Addr4 = dr("BillAddress_Addr4")
            End If

            If (IsDBNull(dr("BillAddress_Addr5"))) Then
                BillAddress_Addr5 = ""
            Else
                BillAddress_Addr5 = dr("BillAddress_Addr5")
            End If

            If (IsDBNull(dr("BillAddress_City"))) Then
                BillAddress_City = ""
            Else
                BillAddress_City = dr("BillAddress_City")
            End If

            If (IsDBNull(dr("BillAddress_State"))) Then
                BillAddress_State = ""
            Else
                BillAddress_State = dr("BillAddress_State")
            End If

            If (IsDBNull(dr("BillAddress_PostalCode"))) Then
                BillAddress_PostalCode = ""
            Else
                BillAddress_PostalCode = dr("BillAddress_PostalCode")
            End If

            If (IsDBNull(dr("BillAddress_Country"))) Then
                BillAddress_Country = ""
            Else
                BillAddress_Country = dr("BillAddress_Country")
            End If

            If (IsDBNull(dr("BillAddress_Note"))) Then
                BillAddress_Note = ""
            Else
                BillAddress_Note = dr("BillAddress_Note")
            End If

            If (IsDBNull(dr("ShipAddress_Addr1"))) Then
                ShipAddress_Addr1 = ""
            Else
                ' The ShipAddress columns are loaded independently of BillAddress. Either address,
                ' both, or neither may end up in the request.
                ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            End If

            If (IsDBNull(dr("ShipAddress_Addr2"))) Then
                ShipAddress_Addr2 = ""
            Else
                ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            End If

            If (IsDBNull(dr("ShipAddress_Addr3"))) Then
                ShipAddress_Addr3 = ""
            Else
                ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            End If

            If (IsDBNull(dr("ShipAddress_Addr4"))) Then
                ShipAddress_Addr4 = ""
            Else
                ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            End If

            If (IsDBNull(dr("ShipAddress_Addr5"))) Then
                ShipAddress_Addr5 = ""
            Else
                ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            End If

            If (IsDBNull(dr("ShipAddress_City"))) Then
                ShipAddress_City = ""
            Else
                ShipAddress_City = dr("ShipAddress_City")
            End If

            If (IsDBNull(dr("ShipAddress_State"))) Then
                ShipAddress_State = ""
            Else
                ShipAddress_State = dr("ShipAddress_State")
            End If

            If (IsDBNull(dr("ShipAddress_PostalCode"))) Then
                ShipAddress_PostalCode = ""
            Else
                ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            End If

            If (IsDBNull(dr("ShipAddress_Country"))) Then
                ShipAddress_Country = ""
            Else
                ShipAddress_Country = dr("ShipAddress_Country")
            End If

            If (IsDBNull(dr("ShipAddress_Note"))) Then
                ShipAddress_Note = ""
            Else
                ShipAddress_Note = dr("ShipAddress_Note")
            End If

            If (IsDBNull(dr("IsPending"))) Then
                IsPending = ""
            Else
                ' A Boolean column becomes "True" or "False" here. It is only turned into the
                ' request's flag form by QBFormatBoolean at build time.
                IsPending = dr("IsPending")
            End If

            If (IsDBNull(dr("IsFinanceCharge"))) Then
                IsFinanceCharge = ""
            Else
                IsFinanceCharge = dr("IsFinanceCharge")
            End If

            If (IsDBNull(dr("PONumber"))) Then
                PONumber = ""
            Else
                PONumber = dr("PONumber")
            End If

            If (IsDBNull(dr("TermsRef_ListID"))) Then
                TermsRef_ListID = ""
            Else
                TermsRef_ListID = dr("TermsRef_ListID")
            End If

            If (IsDBNull(dr("TermsRef_FullName"))) Then
                TermsRef_FullName = ""
            Else
                TermsRef_FullName = dr("TermsRef_FullName")
            End If

            If (IsDBNull(dr("DueDate"))) Then
                DueDate = ""
            Else
                DueDate = dr("DueDate")
            End If

            If (IsDBNull(dr("SalesRepRef_ListID"))) Then
                SalesRepRef_ListID = ""
            Else
                SalesRepRef_ListID = dr("SalesRepRef_ListID")
            End If

            If (IsDBNull(dr("SalesRepRef_FullName"))) Then
                SalesRepRef_FullName = ""
            Else
                SalesRepRef_FullName = dr("SalesRepRef_FullName")
            End If

            If (IsDBNull(dr("FOB"))) Then
                FOB = ""
            Else
                FOB = dr("FOB")
            End If

            If (IsDBNull(dr("ShipDate"))) Then
                ShipDate = ""
            Else
                ShipDate = dr("ShipDate")
            End If

            If (IsDBNull(dr("ShipMethodRef_ListID"))) Then
                ShipMethodRef_ListID = ""
            Else
                ShipMethodRef_ListID = dr("ShipMethodRef_ListID")
            End If

            If (IsDBNull(dr("ShipMethodRef_FullName"))) Then
                ShipMethodRef_FullName = ""
            Else
                ShipMethodRef_FullName = dr("ShipMethodRef_FullName")
            End If

            If (IsDBNull(dr("Subtotal"))) Then
                Subtotal = ""
            Else
                Subtotal = dr("Subtotal")
            End If

            If (IsDBNull(dr("ItemSalesTaxRef_ListID"))) Then
                ItemSalesTaxRef_ListID = ""
            Else
                ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            End If

            If (IsDBNull(dr("ItemSalesTaxRef_FullName"))) Then
                ItemSalesTaxRef_FullName = ""
            Else
                ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            End If

            If (IsDBNull(dr("SalesTaxPercentage"))) Then
                SalesTaxPercentage = ""
            Else
                SalesTaxPercentage = dr("SalesTaxPercentage")
            End If

            If (IsDBNull(dr("SalesTaxTotal"))) Then
                SalesTaxTotal = ""
            Else
                SalesTaxTotal = dr("SalesTaxTotal")
            End If

            If (IsDBNull(dr("AppliedAmount"))) Then
                AppliedAmount = ""
            Else
                AppliedAmount = dr("AppliedAmount")
            End If

            If (IsDBNull(dr("BalanceRemaining"))) Then
                BalanceRemaining = ""
            Else
                BalanceRemaining = dr("BalanceRemaining")
            End If

            If (IsDBNull(dr("CurrencyRef_ListID"))) Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr("CurrencyRef_ListID")
            End If

            If (IsDBNull(dr("CurrencyRef_FullName"))) Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr("CurrencyRef_FullName")
            End If

            If (IsDBNull(dr("ExchangeRate"))) Then
                ExchangeRate = ""
            Else
                ' A numeric column becomes text under the current culture, and Decimal.Parse reads
                ' it back under that same culture. A Decimal 1.25 therefore round-trips to 1.25
                ' whether the culture's decimal separator is a point or a comma. Text stored in a
                ' character column gets no such guarantee.
                ExchangeRate = dr("ExchangeRate")
            End If

            If (IsDBNull(dr("BalRemainingInHomeCurrency"))) Then
                BalRemainingInHomeCurrency = ""
            Else
                BalRemainingInHomeCurrency = dr("BalRemainingInHomeCurrency")
            End If

            If (IsDBNull(dr("Memo"))) Then
                Memo = ""
            Else
                ' Memo goes into both requests unchanged when it is not "".
                Memo = dr("Memo")
            End If

            If (IsDBNull(dr("IsPaid"))) Then
                IsPaid = ""
            Else
                IsPaid = dr("IsPaid")
            End If

            If (IsDBNull(dr("CustomerMsgRef_ListID"))) Then
                CustomerMsgRef_ListID = ""
            Else
                CustomerMsgRef_ListID = dr("CustomerMsgRef_ListID")
            End If

            If (IsDBNull(dr("CustomerMsgRef_FullName"))) Then
                CustomerMsgRef_FullName = ""
            Else
                CustomerMsgRef_FullName = dr("CustomerMsgRef_FullName")
            End If

            If (IsDBNull(dr("IsToBePrinted"))) Then
                IsToBePrinted = ""
            Else
                IsToBePrinted = dr("IsToBePrinted")
            End If

            If (IsDBNull(dr("IsToBeEmailed"))) Then
                IsToBeEmailed = ""
            Else
                IsToBeEmailed = dr("IsToBeEmailed")
            End If

            If (IsDBNull(dr("IsTaxIncluded"))) Then
                IsTaxIncluded = ""
            Else
                ' Loaded whatever the region settings are. Only the build methods consult gQBAU,
                ' gQBCA and gQBUK to decide whether this value is used.
                IsTaxIncluded = dr("IsTaxIncluded")
            End If

            If (IsDBNull(dr("CustSalesTaxCodeRef_ListID"))) Then
                CustSalesTaxCodeRef_ListID = ""
            Else
                CustSalesTaxCodeRef_ListID = dr("CustSalesTaxCodeRef_ListID")
            End If

            If (IsDBNull(dr("CustSalesTaxCodeRef_FullName"))) Then
                CustSalesTaxCodeRef_FullName = ""
            Else
                CustSalesTaxCodeRef_FullName = dr("CustSalesTaxCodeRef_FullName")
            End If

            If (IsDBNull(dr("SuggestedDiscountAmount"))) Then
                SuggestedDiscountAmount = ""
            Else
                SuggestedDiscountAmount = dr("SuggestedDiscountAmount")
            End If

            If (IsDBNull(dr("SuggestedDiscountDate"))) Then
                SuggestedDiscountDate = ""
            Else
                SuggestedDiscountDate = dr("SuggestedDiscountDate")
            End If

            If (IsDBNull(dr("Other"))) Then
                Other = ""
            Else
                Other = dr("Other")
            End If

            If (IsDBNull(dr("CustomField1"))) Then
                CustomField1 = ""
            Else
                CustomField1 = dr("CustomField1")
            End If

            If (IsDBNull(dr("CustomField2"))) Then
                CustomField2 = ""
            Else
                CustomField2 = dr("CustomField2")
            End If

            If (IsDBNull(dr("CustomField3"))) Then
                CustomField3 = ""
            Else
                CustomField3 = dr("CustomField3")
            End If

            If (IsDBNull(dr("CustomField4"))) Then
                CustomField4 = ""
            Else
                CustomField4 = dr("CustomField4")
            End If

            If (IsDBNull(dr("CustomField5"))) Then
                CustomField5 = ""
            Else
                CustomField5 = dr("CustomField5")
            End If

            If (IsDBNull(dr("CustomField6"))) Then
                CustomField6 = ""
            Else
                CustomField6 = dr("CustomField6")
            End If

            If (IsDBNull(dr("CustomField7"))) Then
                CustomField7 = ""
            Else
                CustomField7 = dr("CustomField7")
            End If

            If (IsDBNull(dr("CustomField8"))) Then
                CustomField8 = ""
            Else
                CustomField8 = dr("CustomField8")
            End If

            If (IsDBNull(dr("CustomField9"))) Then
                CustomField9 = ""
            Else
                CustomField9 = dr("CustomField9")
            End If

            If (IsDBNull(dr("CustomField10"))) Then
                CustomField10 = ""
            Else
                CustomField10 = dr("CustomField10")
            End If

            If (IsDBNull(dr("CustomField11"))) Then
                CustomField11 = ""
            Else
                CustomField11 = dr("CustomField11")
            End If

            If (IsDBNull(dr("CustomField12"))) Then
                CustomField12 = ""
            Else
                CustomField12 = dr("CustomField12")
            End If

            If (IsDBNull(dr("CustomField13"))) Then
                CustomField13 = ""
            Else
                CustomField13 = dr("CustomField13")
            End If

            If (IsDBNull(dr("CustomField14"))) Then
                CustomField14 = ""
            Else
                CustomField14 = dr("CustomField14")
            End If

            If (IsDBNull(dr("CustomField15"))) Then
                CustomField15 = ""
            Else
                CustomField15 = dr("CustomField15")
            End If

            If (IsDBNull(dr("ExternalGUID"))) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr("ExternalGUID")
            End If

            If (IsDBNull(dr("UserData"))) Then
                UserData = ""
            Else
                UserData = dr("UserData")
            End If

            ' Read last. When any earlier column fails, the Catch is reached first and Operation
            ' keeps whatever it held before this call.
            If (IsDBNull(dr("Operation"))) Then
                Operation = ""
            Else
                ' Stored lowercased, so "ADD" and "add" end up as the same value.
                Operation = LCase(dr("Operation"))
            End If
        Catch ex As Exception
            ' A missing column or a value that cannot become a String stops the copy at that
            ' field. The fields after it keep whatever they held before. The error is logged and
            ' recorded but not rethrown, so the caller gets no sign of it from this Sub.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Invoice: " & gIDKEYUpdating, gMyName)
            ' NewError receives the class name, the method name, the message and the current key.
            ' The key was set near the top of the method, so it names this invoice whenever the
            ' TxnID column itself was read.
            NewError("Invoice", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the invoice can be sent as an add. Otherwise it returns the message text, or
    ''' on an exception the exception message. Any non-empty result therefore means the invoice
    ''' should not be sent.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' The Try covers only string comparisons. The Catch returns ex.Message, so an unexpected
        ' failure reaches the caller through the same return value as a rule violation.
        Try
            Dim strError As String
            ' Starting from "" means a passing invoice returns exactly "", which is the value that
            ' signals the invoice may be sent.
            strError = ""
            ' The only rule for an add is a customer, given by either ListID or FullName.
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then
                ' Example: ListID "" and FullName "X" passes and returns "". ListID "" and
                ' FullName "" returns exactly this sentence, because strError was still empty.
                strError = strError & "To add an Invoice, you need to enter a Customer ListID or FullName."
            End If
            Return strError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Invoice: " & gIDKEYUpdating, gMyName)
            NewError("Invoice", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs both TxnID and EditSequence. Messages are joined with no separator, so when
    ''' both are missing the result is two sentences run together. The rule for a non-empty result
    ''' is the same as in CheckBeforeSend_AddRq.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim strError As String
            strError = ""
            ' Example: TxnID "T1" with EditSequence "" gives only the EditSequence sentence. Both
            ' empty gives the TxnID sentence followed directly by the EditSequence sentence.
            If TxnID = "" Then
                strError = strError & "To update an Invoice record, you have to provide a valid TxnID."
            End If
            If EditSequence = "" Then
                strError = strError & "To update an Invoice record, you have to provide a valid EditSequence."
            End If

            ' Each line runs its own update check after the header checks, and it is handed the
            ' message text gathered so far.
            For Each invoiceLineRet In invoiceLineRetList
                ' With an empty invoiceLineRetList this loop does nothing, and the result depends
                ' only on the two header fields.
                invoiceLineRet.CheckBeforeSend_ModRq(strError)
            Next

            Return strError
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. Invoice: " & gIDKEYUpdating, gMyName)
            NewError("Invoice", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes this invoice's add elements into the shared gXmlBuilder. No enclosing element is
    ''' opened or closed here, so the caller has to wrap the call. Elements appear in the order the
    ''' blocks below run, so moving a block moves its element in the request. Returns "" on success.
    ''' On failure it returns the exception message, and whatever was written before the failure
    ''' stays in gXmlBuilder.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Every element is guarded by a non-empty test on its field. An invoice with only a
        ' customer filled therefore produces just the CustomerRef aggregate, plus whatever the
        ' lists write.
        Try
            With gXmlBuilder
                '*********************************************then we build the xml
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef")
                    If CustomerRef_ListID <> "" Then
                        .CreateElement("ListID", CustomerRef_ListID)
                    End If
                    ' VB's And evaluates both sides. Both sides are plain string comparisons, so
                    ' the result matches a short-circuit test.
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then
                        .CreateElement("FullName", CustomerRef_FullName)
                    End If
                    .EndAggregate("CustomerRef")
                End If

                ' ClassRef and all the *Ref blocks that follow repeat the CustomerRef pattern
                ' exactly. A change to the ListID-over-FullName rule has to be made in each block
                ' of both build methods.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If

                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef")
                    If ARAccountRef_ListID <> "" Then
                        .CreateElement("ListID", ARAccountRef_ListID)
                    End If
                    If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then
                        .CreateElement("FullName", ARAccountRef_FullName)
                    End If
                    .EndAggregate("ARAccountRef")
                End If

                If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                    .OpenAggregateOnly("TemplateRef")
                    If TemplateRef_ListID <> "" Then
                        .CreateElement("ListID", TemplateRef_ListID)
                    End If
                    If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then
                        .CreateElement("FullName", TemplateRef_FullName)
                    End If
                    .EndAggregate("TemplateRef")
                End If

                ' When TxnDate is empty, QBFormatDate is never called, so no conversion is
                ' attempted and nothing is written.
                If TxnDate <> "" Then
                    ' QBFormatDate is called twice with the same input. An empty result means the
                    ' text could not be turned into a date, and the element is then left out
                    ' instead of sent empty. DueDate and ShipDate follow the same rule.
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If

                ' The aggregate opens only if at least one of the ten address fields is filled.
                ' Inside it, elements are always written Addr1 to Addr5, then City, State,
                ' PostalCode, Country and Note, whatever order the condition lists them in.
                If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                    ' Example: with only BillAddress_City filled, the output is a BillAddress
                    ' aggregate holding a single City element.
                    .OpenAggregateOnly("BillAddress")
                    If BillAddress_Addr1 <> "" Then
                        .CreateElement("Addr1", BillAddress_Addr1)
                    End If
                    If BillAddress_Addr2 <> "" Then
                        .CreateElement("Addr2", BillAddress_Addr2)
                    End If
                    If BillAddress_Addr3 <> "" Then
                        .CreateElement("Addr3", BillAddress_Addr3)
                    End If
                    If BillAddress_Addr4 <> "" Then
                        .CreateElement("Addr4", BillAddress_Addr4)
                    End If
                    If BillAddress_Addr5 <> "" Then
                        .CreateElement("Addr5", BillAddress_Addr5)
                    End If

                    If BillAddress_City <> "" Then
                        .CreateElement("City", BillAddress_City)
                    End If

                    If BillAddress_State <> "" Then
                        .CreateElement("State", BillAddress_State)
                    End If

                    If BillAddress_PostalCode <> "" Then
                        .CreateElement("PostalCode", BillAddress_PostalCode)
                    End If

                    If BillAddress_Country <> "" Then
                        .CreateElement("Country", BillAddress_Country)
                    End If

                    If BillAddress_Note <> "" Then
                        .CreateElement("Note", BillAddress_Note)
                    End If

                    .EndAggregate("BillAddress")
                End If

                ' Same rule as BillAddress: the aggregate opens only if at least one field is
                ' filled, and the inner elements keep a fixed order.
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                    ' Example: with ShipAddress_Note alone filled, ShipAddress holds only Note,
                    ' written after where the address lines would go.
                    .OpenAggregateOnly("ShipAddress")
                    If ShipAddress_Addr1 <> "" Then
                        .CreateElement("Addr1", ShipAddress_Addr1)
                    End If
                    If ShipAddress_Addr2 <> "" Then
                        .CreateElement("Addr2", ShipAddress_Addr2)
                    End If
                    If ShipAddress_Addr3 <> "" Then
                        .CreateElement("Addr3", ShipAddress_Addr3)
                    End If
                    If ShipAddress_Addr4 <> "" Then
                        .CreateElement("Addr4", ShipAddress_Addr4)
                    End If
                    If ShipAddress_Addr5 <> "" Then
                        .CreateElement("Addr5", ShipAddress_Addr5)
                    End If

                    If ShipAddress_City <> "" Then
                        .CreateElement("City", ShipAddress_City)
                    End If

                    If ShipAddress_State <> "" Then
                        .CreateElement("State", ShipAddress_State)
                    End If

                    If ShipAddress_PostalCode <> "" Then
                        .CreateElement("PostalCode", ShipAddress_PostalCode)
                    End If

                    If ShipAddress_Country <> "" Then
                        .CreateElement("Country", ShipAddress_Country)
                    End If

                    If ShipAddress_Note <> "" Then
                        .CreateElement("Note", ShipAddress_Note)
                    End If

                    .EndAggregate("ShipAddress")
                End If

                If IsPending <> "" Then
                    ' Flag fields go through QBFormatBoolean. An empty field leaves the element
                    ' out entirely.
                    .CreateElement("IsPending", .QBFormatBoolean(IsPending))
                End If


                If IsFinanceCharge <> "" Then
                    ' In the add output, IsFinanceCharge sits between IsPending and PONumber.
                    .CreateElement("IsFinanceCharge", .QBFormatBoolean(IsFinanceCharge))
                End If

                If PONumber <> "" Then
                    .CreateElement("PONumber", PONumber)
                End If

                ' Same ListID-over-FullName pattern as CustomerRef, placed after PONumber and
                ' before DueDate.
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef")
                    If TermsRef_ListID <> "" Then
                        .CreateElement("ListID", TermsRef_ListID)
                    End If
                    If TermsRef_FullName <> "" And TermsRef_ListID = "" Then
                        .CreateElement("FullName", TermsRef_FullName)
                    End If
                    .EndAggregate("TermsRef")
                End If

                ' The method still returns "" when a date was dropped. A caller therefore cannot
                ' tell from the return value that DueDate was left out.
                If DueDate <> "" Then
                    If .QBFormatDate(DueDate) <> "" Then
                        .CreateElement("DueDate", .QBFormatDate(DueDate))
                    End If
                End If

                ' Written after DueDate and before FOB, following the same pattern as the other
                ' reference pairs.
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef")
                    If SalesRepRef_ListID <> "" Then
                        .CreateElement("ListID", SalesRepRef_ListID)
                    End If
                    If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then
                        .CreateElement("FullName", SalesRepRef_FullName)
                    End If
                    .EndAggregate("SalesRepRef")
                End If

                If FOB <> "" Then
                    .CreateElement("FOB", FOB)
                End If

                If ShipDate <> "" Then
                    If .QBFormatDate(ShipDate) <> "" Then
                        .CreateElement("ShipDate", .QBFormatDate(ShipDate))
                    End If
                End If

                ' ShipMethodRef follows ShipDate and precedes ItemSalesTaxRef, so the shipping
                ' elements stay grouped in the output.
                If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipMethodRef")
                    If ShipMethodRef_ListID <> "" Then
                        .CreateElement("ListID", ShipMethodRef_ListID)
                    End If
                    If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then
                        .CreateElement("FullName", ShipMethodRef_FullName)
                    End If
                    .EndAggregate("ShipMethodRef")
                End If

                ' Only a reference to a sales tax item is written here, chosen by ListID first and
                ' then FullName.
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef")
                    If ItemSalesTaxRef_ListID <> "" Then
                        .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    End If
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If


                If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerMsgRef")
                    If CustomerMsgRef_ListID <> "" Then
                        .CreateElement("ListID", CustomerMsgRef_ListID)
                    End If
                    If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then
                        .CreateElement("FullName", CustomerMsgRef_FullName)
                    End If
                    .EndAggregate("CustomerMsgRef")
                End If

                ' IsToBePrinted and IsToBeEmailed are independent. Either, both or neither may be
                ' written, each through QBFormatBoolean.
                If IsToBePrinted <> "" Then
                    .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                End If

                If IsToBeEmailed <> "" Then
                    .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                End If

                ' IsTaxIncluded is written only when gQBAU, gQBCA or gQBUK is set. Otherwise a
                ' filled IsTaxIncluded field is ignored.
                If gQBAU Or gQBCA Or gQBUK Then
                    ' VB's Or evaluates all three region flags, and any one of them being True is
                    ' enough. Example: gQBCA True with IsTaxIncluded "True" writes the element,
                    ' while IsTaxIncluded "" still writes nothing.
                    If IsTaxIncluded <> "" Then
                        .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                    End If
                End If

                If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                    ' The fields are named CustSalesTaxCodeRef_*, but the element is
                    ' CustomerSalesTaxCodeRef, so a search for one name will not find the other.
                    .OpenAggregateOnly("CustomerSalesTaxCodeRef")
                    If CustSalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                    End If
                    If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("CustomerSalesTaxCodeRef")
                End If

                ' Other is written as plain text between CustomerSalesTaxCodeRef and ExchangeRate.
                If Other <> "" Then
                    .CreateElement("Other", Other)
                End If

                If ExchangeRate <> "" Then
                    ' Decimal.Parse uses the current culture. Under en-US, "1.25" gives 1.25,
                    ' while "1,25" is read with a thousands separator and gives 125. Text that is
                    ' not a number throws, and the Catch below returns the message.
                    .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If

                ' ExternalGUID is the last header element. Everything after it comes from the
                ' lists.
                If ExternalGUID <> "" Then
                    .CreateElement("ExternalGUID", ExternalGUID)
                End If

                ' The sort reorders linkedTxnList in place, so it stays sorted after this call.
                ' The list is left in its loaded order when gSortRecordsBySeqNum is off.
                If gSortRecordsBySeqNum Then
                    ' SortLinkToTxnBySeqNum catches its own errors. A failed sort therefore does
                    ' not stop the build, and the list is written as it stands after the failure.
                    SortLinkToTxnBySeqNum()
                End If

                ' Each linked transaction becomes one LinkToTxnID element, and only its TxnID is
                ' used. They are written after the header fields and before the SetCredit entries
                ' and the lines.
                For Each linkedTxn In linkedTxnList
                    ' Unlike the header fields, there is no non-empty test here. An entry with an
                    ' empty TxnID still produces a LinkToTxnID element.
                    .CreateElement("LinkToTxnID", linkedTxn.TxnID)
                Next

                For Each setCredit In setCreditList
                    ' The value that each entry's BuildXml_AddRq returns is not read. This method
                    ' returns "" unless an exception reaches the Catch below.
                    setCredit.BuildXml_AddRq()
                Next
                ' Lines are sorted in place just before they are written, so invoiceLineRetList
                ' keeps the new order afterwards.
                If gSortRecordsBySeqNum Then
                    ' Same error handling as the linked-transaction sort: a failure is logged
                    ' inside the sort method, and the lines are still written afterwards.
                    SortInvoiceLineRetBySeqNum()
                End If

                For Each invoiceLineRet In invoiceLineRetList
                    ' Each line writes its own add elements. The order is ascending SeqNum when
                    ' sorting is on, with the -1 entries last, and the load order otherwise.
                    invoiceLineRet.BuildXml_AddRq()
                Next

            End With

            '*********************************************
                'interface --> xml is build successfully

            Return ""
        Catch ex As Exception
            ' The log and error text give this method's name as BuildXmlAddRq, without the
            ' underscore. A search for its errors has to use that spelling.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. Invoice: " & gIDKEYUpdating, gMyName)
            NewError("Invoice", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            ' ex.Message follows the check methods' convention that a non-empty result means the
            ' invoice should not be sent.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes the update elements into gXmlBuilder. As with the add, the enclosing element is the
    ''' caller's job. TxnID and EditSequence are written first. Both are skipped when empty, so
    ''' CheckBeforeSend_ModRq should have returned "" before this runs. IsFinanceCharge,
    ''' ExternalGUID and LinkToTxnID are written only by the add request, not here.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' After the two identity elements, the blocks follow the same order as in BuildXml_AddRq,
        ' leaving out the add-only ones.
        Try
            With gXmlBuilder
                '*********************************************then we build the xml


                If TxnID <> "" Then
                    ' Example: TxnID "T1" and EditSequence "E1" produce TxnID and then
                    ' EditSequence, ahead of CustomerRef and every other field.
                    .CreateElement("TxnID", TxnID)
                End If

                If EditSequence <> "" Then
                    .CreateElement("EditSequence", EditSequence)
                End If


                ' An empty field produces no element here either, rather than an empty one. An
                ' update therefore only carries the fields that hold text.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef")
                    If CustomerRef_ListID <> "" Then
                        .CreateElement("ListID", CustomerRef_ListID)
                    End If
                    If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then
                        .CreateElement("FullName", CustomerRef_FullName)
                    End If
                    .EndAggregate("CustomerRef")
                End If

                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then
                        .CreateElement("ListID", ClassRef_ListID)
                    End If
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then
                        .CreateElement("FullName", ClassRef_FullName)
                    End If
                    .EndAggregate("ClassRef")
                End If

                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef")
                    If ARAccountRef_ListID <> "" Then
                        .CreateElement("ListID", ARAccountRef_ListID)
                    End If
                    If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then
                        .CreateElement("FullName", ARAccountRef_FullName)
                    End If
                    .EndAggregate("ARAccountRef")
                End If

                If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                    .OpenAggregateOnly("TemplateRef")
                    If TemplateRef_ListID <> "" Then
                        .CreateElement("ListID", TemplateRef_ListID)
                    End If
                    If TemplateRef_FullName <> "" And TemplateRef_ListID = "" Then
                        .CreateElement("FullName", TemplateRef_FullName)
                    End If
                    .EndAggregate("TemplateRef")
                End If

                ' Same date rule as the add request. QBFormatDate is called twice, and an empty
                ' result drops the element.
                If TxnDate <> "" Then
                    If .QBFormatDate(TxnDate) <> "" Then
                        .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                    End If
                End If

                If RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                End If

                If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" Or BillAddress_Country <> "" Or BillAddress_Note <> "" Or BillAddress_PostalCode <> "" Or BillAddress_State <> "" Then
                    .OpenAggregateOnly("BillAddress")
                    If BillAddress_Addr1 <> "" Then
                        .CreateElement("Addr1", BillAddress_Addr1)
                    End If
                    If BillAddress_Addr2 <> "" Then
                        .CreateElement("Addr2", BillAddress_Addr2)
                    End If
                    If BillAddress_Addr3 <> "" Then
                        .CreateElement("Addr3", BillAddress_Addr3)
                    End If
                    If BillAddress_Addr4 <> "" Then
                        .CreateElement("Addr4", BillAddress_Addr4)
                    End If
                    If BillAddress_Addr5 <> "" Then
                        .CreateElement("Addr5", BillAddress_Addr5)
                    End If

                    If BillAddress_City <> "" Then
                        .CreateElement("City", BillAddress_City)
                    End If

                    If BillAddress_State <> "" Then
                        .CreateElement("State", BillAddress_State)
                    End If

                    If BillAddress_PostalCode <> "" Then
                        .CreateElement("PostalCode", BillAddress_PostalCode)
                    End If

                    If BillAddress_Country <> "" Then
                        .CreateElement("Country", BillAddress_Country)
                    End If

                    If BillAddress_Note <> "" Then
                        .CreateElement("Note", BillAddress_Note)
                    End If

                    .EndAggregate("BillAddress")
                End If

                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_State <> "" Then
                    .OpenAggregateOnly("ShipAddress")
                    If ShipAddress_Addr1 <> "" Then
                        .CreateElement("Addr1", ShipAddress_Addr1)
                    End If
                    If ShipAddress_Addr2 <> "" Then
                        .CreateElement("Addr2", ShipAddress_Addr2)
                    End If
                    If ShipAddress_Addr3 <> "" Then
                        .CreateElement("Addr3", ShipAddress_Addr3)
                    End If
                    If ShipAddress_Addr4 <> "" Then
                        .CreateElement("Addr4", ShipAddress_Addr4)
                    End If
                    If ShipAddress_Addr5 <> "" Then
                        .CreateElement("Addr5", ShipAddress_Addr5)
                    End If

                    If ShipAddress_City <> "" Then
                        .CreateElement("City", ShipAddress_City)
                    End If

                    If ShipAddress_State <> "" Then
                        .CreateElement("State", ShipAddress_State)
                    End If

                    If ShipAddress_PostalCode <> "" Then
                        .CreateElement("PostalCode", ShipAddress_PostalCode)
                    End If

                    If ShipAddress_Country <> "" Then
                        .CreateElement("Country", ShipAddress_Country)
                    End If

                    If ShipAddress_Note <> "" Then
                        .CreateElement("Note", ShipAddress_Note)
                    End If

                    .EndAggregate("ShipAddress")
                End If

                ' In the update, the output goes from IsPending straight to PONumber.
                If IsPending <> "" Then
                    .CreateElement("IsPending", .QBFormatBoolean(IsPending))
                End If

                If PONumber <> "" Then
                    .CreateElement("PONumber", PONumber)
                End If

                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef")
                    If TermsRef_ListID <> "" Then
                        .CreateElement("ListID", TermsRef_ListID)
                    End If
                    If TermsRef_FullName <> "" And TermsRef_ListID = "" Then
                        .CreateElement("FullName", TermsRef_FullName)
                    End If
                    .EndAggregate("TermsRef")
                End If

                If DueDate <> "" Then
                    If .QBFormatDate(DueDate) <> "" Then
                        .CreateElement("DueDate", .QBFormatDate(DueDate))
                    End If
                End If

                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef")
                    If SalesRepRef_ListID <> "" Then
                        .CreateElement("ListID", SalesRepRef_ListID)
                    End If
                    If SalesRepRef_FullName <> "" And SalesRepRef_ListID = "" Then
                        .CreateElement("FullName", SalesRepRef_FullName)
                    End If
                    .EndAggregate("SalesRepRef")
                End If

                If FOB <> "" Then
                    .CreateElement("FOB", FOB)
                End If

                If ShipDate <> "" Then
                    If .QBFormatDate(ShipDate) <> "" Then
                        .CreateElement("ShipDate", .QBFormatDate(ShipDate))
                    End If
                End If

                If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipMethodRef")
                    If ShipMethodRef_ListID <> "" Then
                        .CreateElement("ListID", ShipMethodRef_ListID)
                    End If
                    If ShipMethodRef_FullName <> "" And ShipMethodRef_ListID = "" Then
                        .CreateElement("FullName", ShipMethodRef_FullName)
                    End If
                    .EndAggregate("ShipMethodRef")
                End If

                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef")
                    If ItemSalesTaxRef_ListID <> "" Then
                        .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    End If
                    If ItemSalesTaxRef_FullName <> "" And ItemSalesTaxRef_ListID = "" Then
                        .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    End If
                    .EndAggregate("ItemSalesTaxRef")
                End If

                If Memo <> "" Then
                    .CreateElement("Memo", Memo)
                End If

                If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerMsgRef")
                    If CustomerMsgRef_ListID <> "" Then
                        .CreateElement("ListID", CustomerMsgRef_ListID)
                    End If
                    If CustomerMsgRef_FullName <> "" And CustomerMsgRef_ListID = "" Then
                        .CreateElement("FullName", CustomerMsgRef_FullName)
                    End If
                    .EndAggregate("CustomerMsgRef")
                End If

                If IsToBePrinted <> "" Then
                    .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                End If

                If IsToBeEmailed <> "" Then
                    .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                End If

                ' Same region test as the add request. IsTaxIncluded is written only when at least
                ' one of the three flags is set and the field is not "".
                If gQBAU Or gQBCA Or gQBUK Then
                    If IsTaxIncluded <> "" Then
                        .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                    End If
                End If

                If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerSalesTaxCodeRef")
                    If CustSalesTaxCodeRef_ListID <> "" Then
                        .CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                    End If
                    If CustSalesTaxCodeRef_FullName <> "" And CustSalesTaxCodeRef_ListID = "" Then
                        .CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                    End If
                    .EndAggregate("CustomerSalesTaxCodeRef")
                End If

                If Other <> "" Then
                    .CreateElement("Other", Other)
                End If

                ' Same parsing rule as in the add request: current culture, and text that is not a
                ' number throws.
                If ExchangeRate <> "" Then
                    ' If the parse throws, the Catch returns the message. gXmlBuilder then already
                    ' holds every update element written above this one.
                    .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If

                For Each setCredit In setCreditList
                    ' Credits in the update are written with each entry's BuildXml_AddRq, the same
                    ' call the add request uses. This method makes no separate update call for
                    ' them.
                    setCredit.BuildXml_AddRq()
                Next
                ' Only the lines are sorted here, because linked transactions are not written in
                ' an update.
                If gSortRecordsBySeqNum Then
                    SortInvoiceLineRetBySeqNum()
                End If

                For Each invoiceLineRet In invoiceLineRetList
                    ' Lines, unlike credits, use their own BuildXml_ModRq here. Their output
                    ' follows the header fields and the credits.
                    invoiceLineRet.BuildXml_ModRq()
                Next

            End With

            '*********************************************
                'interface --> xml is build successfully

            Return ""
        Catch ex As Exception
            ' Logged under the name BuildXml_ModRq, with the underscore, whereas the add method
            ' logs under BuildXmlAddRq.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Invoice: " & gIDKEYUpdating, gMyName)
            NewError("Invoice", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Puts linkedTxnList in ascending SeqNum order, with every entry whose SeqNum is -1 moved
    ''' after all the others.
    ''' </summary>
    Private Sub SortLinkToTxnBySeqNum()
        ' The Catch logs and returns without rethrowing. The caller carries on with linkedTxnList
        ' as it stands.
        Try
            Dim newList As List(Of LinkedTxn)
            ' OrderBy is a stable sort, so entries with equal SeqNum keep their list order. Left
            ' alone, -1 would sort first. For example, SeqNum 3, -1, 1, -1 becomes 1, 3, -1, -1
            ' after the two passes, and the two -1 entries stay in their original relative order.
            newList = linkedTxnList.OrderBy(Function(LinkedTxn) LinkedTxn.SeqNum).ToList

            ' The field is replaced by a new list rather than cleared. A reference to the old list
            ' taken before this call keeps the old order.
            linkedTxnList = New List(Of LinkedTxn)

            'first process records without -1 Sequence
            For Each linkedTxn In newList
                ' Not binds more loosely than =, so this reads Not (SeqNum = -1). Together with
                ' the second loop's test, every entry is added exactly once.
                If Not linkedTxn.SeqNum = -1 Then
                    linkedTxnList.Add(linkedTxn)
                End If
            Next

            'then process records with -1 Sequence
            For Each linkedTxn In newList
                ' An empty linkedTxnList gives an empty newList, so both passes do nothing and the
                ' field ends as a new, empty list.
                If linkedTxn.SeqNum = -1 Then
                    linkedTxnList.Add(linkedTxn)
                End If
            Next

        Catch ex As Exception
            ' When OrderBy throws, the field has not been replaced yet, so linkedTxnList keeps its
            ' original entries and order.
            glog.LogEntry(gError, ex.Message & ". Method: SortLinkToTxnBySeqNum. Invoice: " & gIDKEYUpdating, gMyName)
            NewError("Invoice", "SortLinkToTxnBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
    ''' <summary>
    ''' Puts invoiceLineRetList in ascending SeqNum order. Any line with SeqNum -1 or TxnLineID "-1"
    ''' is moved after all the others.
    ''' </summary>
    Private Sub SortInvoiceLineRetBySeqNum()
        ' If OrderBy throws, for example on a Nothing entry in the list, the field has not yet
        ' been replaced. invoiceLineRetList then keeps its original entries and order.
        Try
            Dim newList As List(Of InvoiceLineRet)
            ' OrderBy is a stable sort, so lines with equal SeqNum keep their list order. A SeqNum
            ' of -1 would sort ahead of 0 and up, which is why the two passes below move those
            ' entries to the end.
            newList = invoiceLineRetList.OrderBy(Function(InvoiceLineRet) InvoiceLineRet.SeqNum).ToList

            ' The field is replaced by a new list rather than cleared. A reference to the old list
            ' taken before this call keeps the old order.
            invoiceLineRetList = New List(Of InvoiceLineRet)

            'first process records without -1 Sequence
            For Each invoiceLineRet In newList
                ' This test and the one in the second loop are exact complements, so every line is
                ' added exactly once. Lines with SeqNum -1 or TxnLineID "-1" go to the end, and
                ' the rest keep ascending SeqNum. For example, (SeqNum 2, "A"), (1, "-1"), (-1,
                ' "B"), (0, "C") sort to -1 B, 0 C, 1 "-1", 2 A. They come out as C, A, B, then
                ' the "-1" line.
                If Not invoiceLineRet.SeqNum = -1 And invoiceLineRet.TxnLineID <> "-1" Then
                    ' Not applies only to SeqNum = -1, and And then joins the result with the
                    ' TxnLineID test. The line is kept here only when both parts hold.
                    invoiceLineRetList.Add(invoiceLineRet)
                End If
            Next

            'then process records with -1 Sequence
            For Each invoiceLineRet In newList
                ' The end group is also in ascending SeqNum order, because it is taken from the
                ' sorted copy. TxnLineID is compared as text, so only the exact string "-1"
                ' matches, not " -1" or "-01".
                If invoiceLineRet.SeqNum = -1 Or invoiceLineRet.TxnLineID = "-1" Then
                    invoiceLineRetList.Add(invoiceLineRet)
                End If
            Next

        Catch ex As Exception
            ' Logged and recorded but not rethrown. BuildXml_AddRq and BuildXml_ModRq then write
            ' the lines in whatever order the field holds.
            glog.LogEntry(gError, ex.Message & ". Method: SortInvoiceLineRetBySeqNum. Invoice: " & gIDKEYUpdating, gMyName)
            NewError("Invoice", "SortInvoiceLineRetBySeqNum", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

End Class
