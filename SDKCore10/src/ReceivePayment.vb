' Holds one received-payment record as text fields, loads them from a data row, checks them, and
' writes them into add or modify request XML. SetDataFromDB fills the fields and sets
' gIDKEYUpdating, which every error handler in the class uses to tag its log entry and its
' NewError call. The check and build functions first handle the payment's own fields. They then
' pass each entry of appliedToTxnRetList to the same-named method on AppliedToTxnRet, so the
' entries add their part to the same message or builder. Each method catches its own exceptions,
' and the four functions return the exception message as their result.
Imports Enumerations
Public Class ReceivePayment
	''' <summary>
	''' Entries this payment is applied to. Their order here is the order their XML is written, and
	''' SortAppliedToTxnRetBySeqNum may swap this field for a newly built, reordered list.
	''' </summary>
	Public appliedToTxnRetList As New List(Of AppliedToTxnRet)
	Public TxnID As String = ""
	Public TimeCreated As String = ""
	Public TimeModified As String = ""
	''' <summary>
	''' Besides its use in modify requests, the value "applyall" in any letter case acts as a switch
	''' on the add path. It skips the per-entry checks and entry XML and writes IsAutoApply instead.
	''' </summary>
	Public EditSequence As String = ""
	Public TxnNumber As String = ""
	Public CustomerRef_ListID As String = ""
	Public CustomerRef_FullName As String = ""
	Public ARAccountRef_ListID As String = ""
	Public ARAccountRef_FullName As String = ""
	Public TxnDate As String = ""
	Public RefNumber As String = ""
	''' <summary>
	''' Amounts and rates are kept as text and only parsed with Decimal.Parse while XML is built. A
	''' non-numeric value therefore shows up as an exception at build time, not when the row is
	''' loaded.
	''' </summary>
	Public TotalAmount As String = ""
	Public CurrencyRef_ListID As String = ""
	Public CurrencyRef_FullName As String = ""
	Public ExchangeRate As String = ""
	Public TotalAmountInHomeCurrency As String = ""
	Public PaymentMethodRef_ListID As String = ""
	Public PaymentMethodRef_FullName As String = ""
	Public Memo As String = ""
	Public DepositToAccountRef_ListID As String = ""
	Public DepositToAccountRef_FullName As String = ""
	Public UnusedPayment As String = ""
	Public UnusedCredits As String = ""
	''' <summary>
	''' CCTII_ fields feed the card input aggregate and CCTRI_ fields feed the result aggregate.
	''' Both are written only when Preferences.IsPersonalDataAccessAllowed is true and the build
	''' method's completeness test passes.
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
	''' Stored in lower case by SetDataFromDB, so a column value of "Add" is held as "add".
	''' </summary>
	Public Operation As String = ""
	''' <summary>
	''' Copies each named column into the matching field and turns DBNull into an empty string. dr
	''' is late-bound, so any object indexable by column name works, and non-string values are
	''' converted to String on assignment. A missing column or failed conversion throws and is
	''' logged and reported. Fields read before it keep their new values and later ones keep their
	''' old values. The CustomField fields are not read here.
	''' </summary>
	Public Sub SetDataFromDB(ByRef dr As Object)
		Try
			If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
			' Set right after TxnID so errors logged for this record, here and in the other
			' methods, carry its TxnID. If reading TxnID itself throws, the tag still holds the
			' previous record's value.
			gIDKEYUpdating = TxnID
			If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
			If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
			If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
			If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
			If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
			If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
			If IsDBNull(dr("ARAccountRef_ListID")) Then ARAccountRef_ListID = "" Else ARAccountRef_ListID = dr("ARAccountRef_ListID")
			If IsDBNull(dr("ARAccountRef_FullName")) Then ARAccountRef_FullName = "" Else ARAccountRef_FullName = dr("ARAccountRef_FullName")
			If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
			If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
			If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
			If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
			If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
			If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
			If IsDBNull(dr("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
			If IsDBNull(dr("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
			If IsDBNull(dr("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
			If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
			If IsDBNull(dr("DepositToAccountRef_ListID")) Then DepositToAccountRef_ListID = "" Else DepositToAccountRef_ListID = dr("DepositToAccountRef_ListID")
			If IsDBNull(dr("DepositToAccountRef_FullName")) Then DepositToAccountRef_FullName = "" Else DepositToAccountRef_FullName = dr("DepositToAccountRef_FullName")
			If IsDBNull(dr("UnusedPayment")) Then UnusedPayment = "" Else UnusedPayment = dr("UnusedPayment")
			If IsDBNull(dr("UnusedCredits")) Then UnusedCredits = "" Else UnusedCredits = dr("UnusedCredits")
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
			If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
			If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
			' Only a non-null value is lower-cased; DBNull becomes an empty string.
			If IsDBNull(dr("Operation")) Then
				Operation = ""
			Else
				Operation = LCase(dr("Operation"))
			End If
		Catch ex As Exception
			' The error is both written to the log and reported through NewError, keyed by
			' gIDKEYUpdating. The sub gives the caller no failure signal of its own.
			glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
			NewError("ReceivePayment", "SetDataFromDB", ex.Message, gIDKEYUpdating)
		End Try
	End Sub
	''' <summary>
	''' Returns the validation messages for an add request, starting from an empty string that is
	''' handed to each applied entry in turn. When EditSequence is "applyall" the entries are not
	''' checked, matching BuildXml_AddRq, which then writes IsAutoApply instead of the entries.
	''' </summary>
	Public Function CheckBeforeSend_AddRq() As String
		Try
			Dim sErrDesc As String = ""
			If LCase(EditSequence) = "applyall" Then
				' An auto-applied payment gets no further checks, so it returns at once with no
				' messages.
				Return ""
			Else
				For Each recAppliedToTxnRet As AppliedToTxnRet In appliedToTxnRetList
					recAppliedToTxnRet.CheckBeforeSend_AddRq(sErrDesc)
				Next
			End If
			' An empty result means no check reported a problem.
			Return sErrDesc
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
			NewError("ReceivePayment", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
			' On an exception the message itself is returned, so the caller sees a non-empty
			' string just as it would for a failed check.
			Return ex.Message
		End Try
	End Function
	''' <summary>
	''' A modify request needs both TxnID and EditSequence. Their messages are appended with no
	''' separator, so when both are missing the two sentences run together. The applied entries are
	''' then checked with the same string.
	''' </summary>
	Public Function CheckBeforeSend_ModRq() As String
		Try
			Dim sErrDesc As String = ""
			If TxnID = "" Then sErrDesc &= "To update a ReceivePayment record, you have to provide a valid TxnID."
			If EditSequence = "" Then sErrDesc &= "To update a ReceivePayment record, you have to provide a valid EditSequence."
			For Each recAppliedToTxnRet As AppliedToTxnRet In appliedToTxnRetList
				recAppliedToTxnRet.CheckBeforeSend_ModRq(sErrDesc)
			Next
			Return sErrDesc
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
			NewError("ReceivePayment", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function
	''' <summary>
	''' Writes the add request body into the shared gXmlBuilder instead of returning XML, and
	''' returns "" on success or the exception message. Elements are written in a fixed order. An
	''' exception partway through leaves the elements already written in the builder.
	''' </summary>
	Public Function BuildXml_AddRq() As String
		Try
			With gXmlBuilder
				' Each reference aggregate is opened when either part is set, but ListID wins.
				' With ListID "A1" and FullName "Main", only ListID is written; FullName appears
				' only when ListID is empty.
				If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
					.OpenAggregateOnly("CustomerRef", "", "", "")
					If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
					If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
					.EndAggregate("CustomerRef")
				End If
				If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
					.OpenAggregateOnly("ARAccountRef", "", "", "")
					If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
					If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then .CreateElement("FullName", ARAccountRef_FullName)
					.EndAggregate("ARAccountRef")
				End If
				' The date is formatted twice. When QBFormatDate returns an empty string, TxnDate
				' is left out rather than sent unformatted.
				If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
				If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
				' Decimal.Parse follows the current culture, so "12.50" parses where the culture
				' uses a dot. Text that does not parse throws, and the whole build returns that
				' exception message.
				If TotalAmount <> "" Then .CreateElement("TotalAmount", .QBFormatDecimalTotal(Decimal.Parse(TotalAmount)))
				If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
				If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
					.OpenAggregateOnly("PaymentMethodRef", "", "", "")
					If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
					If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
					.EndAggregate("PaymentMethodRef")
				End If
				If Memo <> "" Then .CreateElement("Memo", Memo)
				If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
					.OpenAggregateOnly("DepositToAccountRef", "", "", "")
					If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
					If DepositToAccountRef_FullName <> "" And DepositToAccountRef_ListID = "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
					.EndAggregate("DepositToAccountRef")
				End If
				' Card data is considered only when personal data access is allowed; otherwise no
				' card aggregate is written, whatever the fields hold.
				If Preferences.IsPersonalDataAccessAllowed Then
					Dim bAddCreditCardTxnInputInfo As Boolean = False
					' Input info counts as complete only when card number, name on card, and
					' expiration month and year are all non-empty and the month and year are not
					' "0". For example, month "0" blocks the aggregate even with every other field
					' set.
					If CCTII_CreditCardNumber <> "" And CCTII_ExpirationMonth <> "" And CCTII_ExpirationMonth <> "0" And CCTII_ExpirationYear <> "" And CCTII_ExpirationYear <> "0" And CCTII_NameOnCard <> "" Then bAddCreditCardTxnInputInfo = True
					Dim bAddCreditCardTxnResultInfo As Boolean = False
					' Result info likewise needs result code, message, transaction ID, merchant
					' account, payment status and authorization stamp, and the code and stamp must
					' also not be "0".
					If CCTRI_ResultCode <> "" And CCTRI_ResultCode <> "0" And CCTRI_ResultMessage <> "" And CCTRI_CreditCardTransID <> "" And CCTRI_MerchantAccountNumber <> "" And CCTRI_PaymentStatus <> "" And CCTRI_TxnAuthorizationStamp <> "" And CCTRI_TxnAuthorizationStamp <> "0" Then bAddCreditCardTxnResultInfo = True
					' Both halves must be complete, because the input and result aggregates are
					' only ever written together inside CreditCardTxnInfo. One complete half alone
					' writes nothing.
					If bAddCreditCardTxnInputInfo And bAddCreditCardTxnResultInfo Then
						.OpenAggregateOnly("CreditCardTxnInfo", "", "", "")
						.OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
						If CCTII_CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CCTII_CreditCardNumber)
						If CCTII_ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", CCTII_ExpirationMonth)
						If CCTII_ExpirationYear <> "" Then .CreateElement("ExpirationYear", CCTII_ExpirationYear)
						If CCTII_NameOnCard <> "" Then .CreateElement("NameOnCard", CCTII_NameOnCard)
						If CCTII_CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CCTII_CreditCardAddress)
						If CCTII_CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CCTII_CreditCardPostalCode)
						If CCTII_CommercialCardCode <> "" Then .CreateElement("CommercialCardCode", CCTII_CommercialCardCode)
						If CCTII_TransactionMode <> "" Then .CreateElement("TransactionMode", CCTII_TransactionMode)
						If CCTII_CreditCardTxnType <> "" Then .CreateElement("CreditCardTxnType", CCTII_CreditCardTxnType)
						.EndAggregate("CreditCardTxnInputInfo")
						.OpenAggregateOnly("CreditCardTxnResultInfo", "", "", "")
						If CCTRI_ResultCode <> "" Then .CreateElement("ResultCode", CCTRI_ResultCode)
						If CCTRI_ResultMessage <> "" Then .CreateElement("ResultMessage", CCTRI_ResultMessage)
						If CCTRI_CreditCardTransID <> "" Then .CreateElement("CreditCardTransID", CCTRI_CreditCardTransID)
						If CCTRI_MerchantAccountNumber <> "" Then .CreateElement("MerchantAccountNumber", CCTRI_MerchantAccountNumber)
						If CCTRI_AuthorizationCode <> "" Then .CreateElement("AuthorizationCode", CCTRI_AuthorizationCode)
						If CCTRI_AVSStreet <> "" Then .CreateElement("AVSStreet", CCTRI_AVSStreet)
						If CCTRI_AVSZip <> "" Then .CreateElement("AVSZip", CCTRI_AVSZip)
						If CCTRI_CardSecurityCodeMatch <> "" Then .CreateElement("CardSecurityCodeMatch", CCTRI_CardSecurityCodeMatch)
						If CCTRI_ReconBatchID <> "" Then .CreateElement("ReconBatchID", CCTRI_ReconBatchID)
						If CCTRI_PaymentGroupingCode <> "" Then .CreateElement("PaymentGroupingCode", CCTRI_PaymentGroupingCode)
						If CCTRI_PaymentStatus <> "" Then .CreateElement("PaymentStatus", CCTRI_PaymentStatus)
						If CCTRI_TxnAuthorizationTime <> "" Then
							' TxnAuthorizationTime is dropped when QBFormatDateTime gives an empty
							' string for the stored text.
							If .QBFormatDateTime(CCTRI_TxnAuthorizationTime) <> "" Then .CreateElement("TxnAuthorizationTime", .QBFormatDateTime(CCTRI_TxnAuthorizationTime))
						End If
						If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
						If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
						.EndAggregate("CreditCardTxnResultInfo")
						.EndAggregate("CreditCardTxnInfo")
					End If
				End If
				If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
				Dim seqno As String = ""
				seqno = LCase(EditSequence)
				' With "applyall" the payment asks for automatic application through IsAutoApply
				' and the entries are not written. Any other EditSequence value, including an
				' empty one, writes each entry in list order.
				If seqno = "applyall" Then
					.CreateElement("IsAutoApply", .QBFormatBoolean("1"))
				Else
					'Sort by SeqNum if the flag is set to true
					If gSortRecordsBySeqNum Then SortAppliedToTxnRetBySeqNum()
					' Each entry writes its own elements into the same builder, so they follow
					' every payment-level element above.
					For Each recAppliedToTxnRet As AppliedToTxnRet In appliedToTxnRetList
						recAppliedToTxnRet.BuildXml_AddRq()
					Next
				End If
			End With
			Return ""
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
			NewError("ReceivePayment", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function
	''' <summary>
	''' Writes the modify request body into gXmlBuilder and returns "" or the exception message. The
	''' reference, date and amount fields follow the same ListID-over-FullName and formatting rules
	''' as BuildXml_AddRq. The entries are always written here, since "applyall" has no meaning on
	''' this path.
	''' </summary>
	Public Function BuildXml_ModRq() As String
		Try
			With gXmlBuilder
				' TxnID and EditSequence come first and are each left out when empty;
				' CheckBeforeSend_ModRq is what reports those empty cases.
				If TxnID <> "" Then .CreateElement("TxnID", TxnID)
				If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
				If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
					.OpenAggregateOnly("CustomerRef", "", "", "")
					If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
					If CustomerRef_FullName <> "" And CustomerRef_ListID = "" Then .CreateElement("FullName", CustomerRef_FullName)
					.EndAggregate("CustomerRef")
				End If
				If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
					.OpenAggregateOnly("ARAccountRef", "", "", "")
					If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
					If ARAccountRef_FullName <> "" And ARAccountRef_ListID = "" Then .CreateElement("FullName", ARAccountRef_FullName)
					.EndAggregate("ARAccountRef")
				End If
				If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
				If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
				If TotalAmount <> "" Then .CreateElement("TotalAmount", .QBFormatDecimalTotal(Decimal.Parse(TotalAmount)))
				If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
				If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
					.OpenAggregateOnly("PaymentMethodRef", "", "", "")
					If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
					If PaymentMethodRef_FullName <> "" And PaymentMethodRef_ListID = "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
					.EndAggregate("PaymentMethodRef")
				End If
				If Memo <> "" Then .CreateElement("Memo", Memo)
				If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
					.OpenAggregateOnly("DepositToAccountRef", "", "", "")
					If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
					If DepositToAccountRef_FullName <> "" And DepositToAccountRef_ListID = "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
					.EndAggregate("DepositToAccountRef")
				End If
				' Unlike the add path, any one filled input field is enough to set this flag,
				' though CreditCardTxnType on its own does not set it.
				Dim bAddCreditCardTxnInputInfoMod As Boolean = False
				If CCTII_CreditCardNumber <> "" Or CCTII_ExpirationMonth <> "" Or CCTII_ExpirationYear <> "" Or CCTII_NameOnCard <> "" Or CCTII_CreditCardAddress <> "" Or CCTII_CreditCardPostalCode <> "" Or CCTII_CommercialCardCode <> "" Or CCTII_TransactionMode <> "" Then bAddCreditCardTxnInputInfoMod = True
				' A "0" expiration month or year overrides the test above and clears the flag. For
				' example, a name on card with month "0" gives no input aggregate.
				If CCTII_ExpirationMonth = "0" Or CCTII_ExpirationYear = "0" Then bAddCreditCardTxnInputInfoMod = False
				Dim bAddCreditCardTxnResultInfoMod As Boolean = False
				' Any filled result field sets this flag; ClientTransID is not among the fields
				' tested.
				If CCTRI_ResultCode <> "" Or CCTRI_ResultMessage <> "" Or CCTRI_CreditCardTransID <> "" Or CCTRI_MerchantAccountNumber <> "" Or CCTRI_AuthorizationCode <> "" Or CCTRI_AVSStreet <> "" Or CCTRI_AVSZip <> "" Or CCTRI_CardSecurityCodeMatch <> "" Or CCTRI_ReconBatchID <> "" Or CCTRI_PaymentGroupingCode <> "" Or CCTRI_PaymentStatus <> "" Or CCTRI_TxnAuthorizationTime <> "" Or CCTRI_TxnAuthorizationStamp <> "" Then bAddCreditCardTxnResultInfoMod = True
				' A result code or authorization stamp of "0" clears the flag even when other
				' result fields are set.
				If CCTRI_ResultCode = "0" Or CCTRI_TxnAuthorizationStamp = "0" Then bAddCreditCardTxnResultInfoMod = False
				If Preferences.IsPersonalDataAccessAllowed Then
					' Both flags are worked out before the personal-data test, and both must hold.
					' A modify request with only input fields or only result fields therefore
					' writes no card data.
					If bAddCreditCardTxnInputInfoMod And bAddCreditCardTxnResultInfoMod Then
						.OpenAggregateOnly("CreditCardTxnInfoMod", "", "", "")
						.OpenAggregateOnly("CreditCardTxnInputInfoMod", "", "", "")
						If CCTII_CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CCTII_CreditCardNumber)
						If CCTII_ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", CCTII_ExpirationMonth)
						If CCTII_ExpirationYear <> "" Then .CreateElement("ExpirationYear", CCTII_ExpirationYear)
						If CCTII_NameOnCard <> "" Then .CreateElement("NameOnCard", CCTII_NameOnCard)
						If CCTII_CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CCTII_CreditCardAddress)
						If CCTII_CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CCTII_CreditCardPostalCode)
						If CCTII_CommercialCardCode <> "" Then .CreateElement("CommercialCardCode", CCTII_CommercialCardCode)
						If CCTII_TransactionMode <> "" Then .CreateElement("TransactionMode", CCTII_TransactionMode)
						If CCTII_CreditCardTxnType <> "" Then .CreateElement("CreditCardTxnType", CCTII_CreditCardTxnType)
						.EndAggregate("CreditCardTxnInputInfoMod")
						.OpenAggregateOnly("CreditCardTxnResultInfoMod", "", "", "")
						If CCTRI_ResultCode <> "" Then .CreateElement("ResultCode", CCTRI_ResultCode)
						If CCTRI_ResultMessage <> "" Then .CreateElement("ResultMessage", CCTRI_ResultMessage)
						If CCTRI_CreditCardTransID <> "" Then .CreateElement("CreditCardTransID", CCTRI_CreditCardTransID)
						If CCTRI_MerchantAccountNumber <> "" Then .CreateElement("MerchantAccountNumber", CCTRI_MerchantAccountNumber)
						If CCTRI_AuthorizationCode <> "" Then .CreateElement("AuthorizationCode", CCTRI_AuthorizationCode)
						If CCTRI_AVSStreet <> "" Then .CreateElement("AVSStreet", CCTRI_AVSStreet)
						If CCTRI_AVSZip <> "" Then .CreateElement("AVSZip", CCTRI_AVSZip)
						If CCTRI_CardSecurityCodeMatch <> "" Then .CreateElement("CardSecurityCodeMatch", CCTRI_CardSecurityCodeMatch)
						If CCTRI_ReconBatchID <> "" Then .CreateElement("ReconBatchID", CCTRI_ReconBatchID)
						If CCTRI_PaymentGroupingCode <> "" Then .CreateElement("PaymentGroupingCode", CCTRI_PaymentGroupingCode)
						If CCTRI_PaymentStatus <> "" Then .CreateElement("PaymentStatus", CCTRI_PaymentStatus)
						If CCTRI_TxnAuthorizationTime <> "" Then
							If .QBFormatDateTime(CCTRI_TxnAuthorizationTime) <> "" Then .CreateElement("TxnAuthorizationTime", .QBFormatDateTime(CCTRI_TxnAuthorizationTime))
						End If
						If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
						If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
						.EndAggregate("CreditCardTxnResultInfoMod")
						.EndAggregate("CreditCardTxnInfoMod")
					End If
				End If
				'Sort by SeqNum if the flag is set to true
				If gSortRecordsBySeqNum Then SortAppliedToTxnRetBySeqNum()
				' Entries are written after the card aggregate, in the list's current order, which
				' the optional sort just above may have changed.
				For Each recAppliedToTxnRet As AppliedToTxnRet In appliedToTxnRetList
					recAppliedToTxnRet.BuildXml_ModRq()
				Next
			End With
			Return ""
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
			NewError("ReceivePayment", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
			Return ex.Message
		End Try
	End Function
	''' <summary>
	''' Reorders appliedToTxnRetList by SeqNum and puts entries with SeqNum -1 last. OrderBy is
	''' stable, so entries with equal SeqNums keep their original order. For SeqNums 3, -1, 1, the
	''' sort gives -1, 1, 3, and the two loops then produce 1, 3, -1.
	''' </summary>
	Private Sub SortAppliedToTxnRetBySeqNum()
		Try
			Dim tempList As List(Of AppliedToTxnRet)
			tempList = appliedToTxnRetList.OrderBy(Function(AppliedToTxnRet) AppliedToTxnRet.SeqNum).ToList()
			' A new list replaces the field, so a reference to the old list taken before this call
			' does not see the new order.
			appliedToTxnRetList = New List(Of AppliedToTxnRet)
			For Each x As AppliedToTxnRet In tempList
				' First pass keeps only the numbered entries, already in ascending SeqNum order.
				If x.SeqNum <> -1 Then appliedToTxnRetList.Add(x)
			Next
			For Each x As AppliedToTxnRet In tempList
				' Second pass appends the -1 entries after every numbered one, keeping their
				' original relative order.
				If x.SeqNum = -1 Then appliedToTxnRetList.Add(x)
			Next
		Catch ex As Exception
			glog.LogEntry(gError, ex.Message & ". Method: SortEstimateLineRetBySeqNum. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
			NewError("ReceivePayment", "SortAppliedToTxnRetBySeqNum", ex.Message, gIDKEYUpdating)
		End Try
	End Sub
End Class
