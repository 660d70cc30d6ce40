' Holds one sales receipt line as a flat set of string fields, loads them from a database row, and
' turns them into XML for add and modify requests. SetDataFromDB fills the fields and maps
' database nulls to empty strings. BuildXml_AddRq or BuildXml_ModRq then writes one line aggregate
' into the shared gXmlBuilder. An empty string means "not set" throughout and suppresses the
' matching element. Custom fields ride inside the add aggregate, but for an existing line
' UpdateCustomFields sends one separate request per field. Failures are logged and recorded
' through NewError rather than thrown, so callers carry on after an error.
Imports SDKCore10.Module_SDKCore
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports MySql.Data.MySqlClient
Imports System.Math
''' <summary>
''' All values, numbers and dates included, are kept as strings and parsed only when XML is built,
''' so a stored value that will not parse causes no error here and is simply left out of the
''' request.
''' </summary>
Public Class SalesReceiptLineRet
    ''' <summary>
    ''' Name passed to NewError and written into log entries to tag errors raised by this class.
    ''' </summary>
    Public Const TableNameQB As String = "SalesReceiptLineRet"
    Public Const TableNameDB As String = "salesreceiptlineret"
    ''' <summary>
    ''' Written only by the modify request, where it picks the existing line; the add request never
    ''' sends it.
    ''' </summary>
    Public TxnLineID As String = ""
    ''' <summary>
    ''' Each reference is stored as a ListID and FullName pair, and the builders send the ListID in
    ''' preference to the FullName.
    ''' </summary>
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public Desc As String = ""
    ''' <summary>
    ''' Parsed with Decimal.TryParse only at build time; text such as "abc" can sit here but is
    ''' never sent.
    ''' </summary>
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    ''' <summary>
    ''' Rate and RatePercent are alternatives: when Rate is non-empty both builders ignore
    ''' RatePercent, even if Rate then fails to parse.
    ''' </summary>
    Public Rate As String = ""
    Public RatePercent As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' Both builders treat the exact text "0.00" like an empty value; other spellings of zero such
    ''' as "0" are still sent.
    ''' </summary>
    Public Amount As String = ""
    ''' <summary>
    ''' Loaded from the database but written by neither builder.
    ''' </summary>
    Public TaxAmount As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    ''' <summary>
    ''' At most one of SerialNumber and LotNumber is sent, chosen by the IsTrackingSerialOrLotNumber
    ''' preference.
    ''' </summary>
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    ''' <summary>
    ''' Passed through QBFormatDate when building; the text "0001-01-01 00:00:00" is filtered out
    ''' only by the modify request.
    ''' </summary>
    Public ServiceDate As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public Other1 As String = ""
    Public Other2 As String = ""
    ''' <summary>
    ''' The CCTII_ fields feed CreditCardTxnInputInfo and the CCTRI_ fields feed
    ''' CreditCardTxnResultInfo; only BuildXml_AddRq writes either group.
    ''' </summary>
    Public CCTII_CreditCardNumber As String = "" 'The number on the charge card. Mandatory when executing a credit card transaction.
    Public CCTII_ExpirationMonth As String = "" 'The month the charge card expires. Mandatory when executing a credit card transaction.
    Public CCTII_ExpirationYear As String = "" 'The calendar year the charge card expires. Use the full year format (i.e. 2011 instead of just 11). Mandatory when executing a credit card transaction.
    Public CCTII_NameOnCard As String = "" 'The name of the person to whom the charge card is issued. Mandatory when executing a credit card transaction.
    Public CCTII_CreditCardAddress As String = "" 'The address associated with the customer or consumer to whom the charge card is issued.
    Public CCTII_CreditCardPostalCode As String = "" 'The postal code associated with the customer or consumer to whom the charge card is issued.
    Public CCTII_CommercialCardCode As String = "" 'The code received by the merchant from the customer to enhance the merchant's access to data tied to more lucrative cards such as procurement or corporate cards. Also referred to as the 'purchase order', 'reference identification', or 'transaction reference' number.
    Public CCTII_TransactionMode As String = "" 'The mode of transaction being requested. Possible values are: CardPresent, CardNotPresent.
    Public CCTII_CreditCardTxnType As String = "" 'The type of credit card transaction that is being requested. Possible values are: Authorization, Charge, Refund, Capture, Void, ForceCapture.
    Public CCTRI_ResultCode As String = "" 'The processing status of the credit card transaction. Sufficient information to determine the result of the credit card processing request is decribed by the response code.
    Public CCTRI_ResultMessage As String = "" 'A detailed description of the ResultCode.
    Public CCTRI_CreditCardTransID As String = "" 'The identifier created by Intuit Payments Network to uniquely identify the credit card transaction processing request.
    Public CCTRI_MerchantAccountNumber As String = "" 'The identifier created by Intuit Payments Network to uniquely identify the merchant account used when processing the credit card transaction.
    Public CCTRI_AuthorizationCode As String = "" 'Present only if the transaction has been Approved, this identifier is created by the card issuer and is used to trace the transaction during settlement.
    Public CCTRI_AVSStreet As String = "" 'Use for the fraud detection process. Indicates the Address Verification Service (AVS) match on the account holder's street number and street name entered. Partial matches are possible, so results may be Y, N, X or null. Populated in the response only and will therefore not appear in the Credit Card Transaction Entry window.
    Public CCTRI_AVSZip As String = "" '	Use for the fraud detection process. Indicates the Address Verification Service (AVS) match on the account holder's billing postal code entered. Partial matches are possible, so results may be Y, N, X, or null. This field is populated in the response only and will therefore not appear in the Credit Card Transaction Entry window.
    Public CCTRI_CardSecurityCodeMatch As String = "" '	Use for the fraud detection process. Indicates whether or not the three- or four-digit CSC (Card Security Code) entered at the time of transaction matched the code stored on the card. Possible values are NoMatch, Match, NotAvailable. Populated in the response only and will therefore not appear in the Credit Card Transaction Entry window.
    Public CCTRI_ReconBatchID As String = "" 'The batch ID tied to the merchant account used to process the credit card transaction.
    Public CCTRI_PaymentGroupingCode As String = "" 'The code assigned to the batch in which the transaction is to be included.
    Public CCTRI_PaymentStatus As String = "" 'The processing status of the transaction. Possible values are: Completed, Failed.
    Public CCTRI_TxnAuthorizationTime As String = "" 'This date time value represents the time at which the authorization was given for this credit card transaction.
    Public CCTRI_TxnAuthorizationStamp As String = "" 'This number represents the time at which the authorization was given for this credit card transaction.
    Public CCTRI_ClientTransID As String = "" 'A user-generated identifier for the transaction. The value is echoed back to the application when it is returned by Intuit Payments Network. May be set to null.
    ''' <summary>
    ''' BuildXml_AddRq sends these fifteen values inside a new line, while UpdateCustomFields sends
    ''' them one request at a time for an existing line.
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
    ''' <summary>
    ''' PARENT_IDKEY and GroupPARENT_IDKEY are loaded from the row but not used by any XML builder
    ''' in this class.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number"; SetDataFromDB also stores it when the SeqNum column is null.
    ''' </summary>
    Public SeqNum As Integer = -1
    ''' <summary>
    ''' Copies one row into the fields. dr is late bound, so it must expose a column indexer, as a
    ''' DataRow or an open data reader does, and each value is converted to String on assignment.
    ''' Every listed column must exist. A missing column throws, which leaves the fields before it
    ''' updated and those after it with their old values; the outer handler then logs the failure
    ''' and records it with NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' A DBNull becomes the empty string, which the XML builders read as "not set".
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            ' The description column is "Desc" for SqlServer, Access and Azure, and "Description"
            ' for MySql and Oracle. Any other DbType leaves Desc at its previous value.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.Access
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
            End Select
            ' Numeric columns such as Quantity, Rate and Amount arrive as their String conversion,
            ' so their exact text depends on how the column value converts, which matters for the
            ' "0.00" test in the builders.
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("RatePercent")) Then RatePercent = "" Else RatePercent = dr("RatePercent")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("TaxAmount")) Then TaxAmount = "" Else TaxAmount = dr("TaxAmount")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("SerialNumber")) Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("LotNumber")) Then LotNumber = "" Else LotNumber = dr("LotNumber")
            If IsDBNull(dr("ServiceDate")) Then ServiceDate = "" Else ServiceDate = dr("ServiceDate")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("Other1")) Then Other1 = "" Else Other1 = dr("Other1")
            If IsDBNull(dr("Other2")) Then Other2 = "" Else Other2 = dr("Other2")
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
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            ' SeqNum has its own Try so that a malformed value is only logged and never reaches
            ' the outer handler, which would also record a NewError.
            Try
                ' The value goes through CStr and then Integer.Parse, so a column holding 12 or
                ' "12" gives 12, while "12.0" or an empty string throws; on a throw SeqNum keeps
                ' its previous value because the assignment never happens.
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(CStr(dr("SeqNum")))
            Catch ex As Exception
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesReceiptLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Problems found here are reported by appending to the caller's BeforeSend string through
    ''' ByRef, so text already in it is kept and several messages can accumulate.
    ''' </summary>
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. SalesReceiptLineRet", gMyName, False)
            BeforeSend &= ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one SalesReceiptLineAdd aggregate into the shared gXmlBuilder and closes only what it
    ''' opens, so any enclosing structure is up to the caller. Elements come out in a fixed order,
    ''' and each is written only when its field is non-empty and, for numbers and dates,
    ''' convertible, so bad values are dropped silently rather than failing the request.
    ''' </summary>
    Public Sub BuildXml_AddRq()
        Try
            ' tempDec is only the TryParse target; the value actually written is parsed a second
            ' time with Decimal.Parse.
            Dim tempDec As Decimal = 0
            ' Every dotted call below goes to the shared gXmlBuilder, so this method's output is
            ' appended to whatever the builder already holds.
            With gXmlBuilder
                .OpenAggregateOnly("SalesReceiptLineAdd", "", "", "")
                ' With ListID "X1" and FullName "Widget" only the ListID element is written,
                ' FullName is used only when ListID is empty, and when both are empty no ItemRef
                ' aggregate appears at all.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Quantity "2.5" passes TryParse and is written through QBFormatDecimal; "two"
                ' fails, and no Quantity element is written, with no error raised.
                If Quantity <> "" Then If Decimal.TryParse(Quantity, tempDec) Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                'OverrideUOMSetRef Not on AddRq
                If Rate <> "" Then
                    ' The branch is chosen by whether Rate is non-empty, not by whether it parses,
                    ' so Rate "abc" with RatePercent "5" writes neither element.
                    If Decimal.TryParse(Rate, tempDec) Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                ElseIf RatePercent <> "" Then
                    ' Reached only when Rate is the empty string; the percentage uses the same
                    ' QBFormatPrice formatting as Rate.
                    If Decimal.TryParse(RatePercent, tempDec) Then .CreateElement("RatePercent", .QBFormatPrice(Decimal.Parse(RatePercent)))
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' Amount is compared as text before parsing: "0.00" is skipped, while "0" or "0.0"
                ' pass both tests and go out as a zero amount through QBFormatDecimalTotal.
                If Amount <> "" And Amount <> "0.00" Then If Decimal.TryParse(Amount, tempDec) Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                'TaxAmount Not on AddRq
                If gQBXmlVersion > 9 Then
                    ' Site references need a request version above 9 and the multi-location
                    ' inventory preference; otherwise any stored site values are dropped without
                    ' notice.
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteRef", "", "", "")
                            If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                            If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
                            .EndAggregate("InventorySiteRef")
                        End If
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                    End If
                End If
                ' Serial or lot numbers need a version above 10 and the tracking preference, and
                ' the preference text must be exactly "SerialNumber" or "LotNumber"; any other
                ' value writes neither.
                If gQBXmlVersion > 10 Then
                    If Preferences.IsTrackingOnPurchaseTransactionsEnabled Then
                        If Preferences.IsTrackingSerialOrLotNumber = "SerialNumber" Then
                            If SerialNumber <> "" Then
                                .CreateElement("SerialNumber", SerialNumber)
                            End If
                        ElseIf Preferences.IsTrackingSerialOrLotNumber = "LotNumber" Then
                            If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                        End If
                    End If
                End If
                ' QBFormatDate is called twice, once to test and once to write, and an empty
                ' result is taken as an unconvertible date, so the element is omitted.
                If ServiceDate <> "" Then If .QBFormatDate(ServiceDate) <> "" Then .CreateElement("ServiceDate", .QBFormatDate(ServiceDate))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' Input info counts as complete only when card number, expiration month,
                ' expiration year and name on card are all non-empty; address, postal code and the
                ' remaining input fields are optional.
                Dim NewCCTII As Boolean = False
                If CCTII_CreditCardNumber <> "" And CCTII_ExpirationMonth <> "" And CCTII_ExpirationYear <> "" And CCTII_NameOnCard <> "" Then
                    NewCCTII = True
                End If
                Dim NewCCTRI As Boolean = False
                ' Result info counts as complete only when result code, result message,
                ' transaction ID, merchant account number, payment status and authorization stamp
                ' are all non-empty.
                If CCTRI_ResultCode <> "" And CCTRI_ResultMessage <> "" And CCTRI_CreditCardTransID <> "" And CCTRI_MerchantAccountNumber <> "" And CCTRI_PaymentStatus <> "" And CCTRI_TxnAuthorizationStamp <> "" Then
                    NewCCTRI = True
                End If
                ' The CreditCardTxnInfo aggregate is written only when personal data access is
                ' allowed and both halves are complete. If NameOnCard is empty, for example, no
                ' card fields are sent at all, not even a complete result half.
                If Preferences.IsPersonalDataAccessAllowed Then
                    If NewCCTII And NewCCTRI Then
                        .OpenAggregateOnly("CreditCardTxnInfo", "", "", "")
                        .OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                        ' The mandatory fields are already known to be non-empty at this point, so
                        ' these checks only make a difference for the optional ones.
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
                        ' Formatted with the same date helper as ServiceDate and omitted when that
                        ' helper returns an empty string.
                        If CCTRI_TxnAuthorizationTime <> "" Then If .QBFormatDate(CCTRI_TxnAuthorizationTime) <> "" Then .CreateElement("TxnAuthorizationTime", .QBFormatDate(CCTRI_TxnAuthorizationTime))
                        If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                        If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
                        .EndAggregate("CreditCardTxnResultInfo")
                        .EndAggregate("CreditCardTxnInfo")
                    End If
                End If
                ' CustomFieldsListMaker receives all fifteen values, and the loop below reads the
                ' shared gCustomFieldList straight after, so the call and the loop must stay
                ' together.
                CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
                For position As Integer = 1 To gCustomFieldList.Count
                    ' Positions start at 1 while list indexes start at 0, so the first entry goes
                    ' out as position 1 with the "Item" argument.
                    BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
                Next
                ' Every aggregate opened above has been closed by this point, which keeps the
                ' nesting balanced when the line closes.
                .EndAggregate("SalesReceiptLineAdd")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. SalesReceiptLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one SalesReceiptLineMod aggregate for changing an existing line. It follows the add
    ''' layout, but it adds TxnLineID, makes Quantity and Amount depend on Rate, and skips a minimum
    ''' date. It writes no credit card or custom field data; custom fields for an existing line go
    ''' through UpdateCustomFields instead.
    ''' </summary>
    Public Sub BuildXml_ModRq()
        Try
            Dim tempDec As Decimal = 0
            With gXmlBuilder
                .OpenAggregateOnly("SalesReceiptLineMod", "", "", "")
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                'TxnLineID is only in ModRq
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                'Rate or Amount must be set to include Quantity
                If Rate <> "" Or Amount <> "" Then If Quantity <> "" Then If Decimal.TryParse(Quantity, tempDec) Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                'OverrideUOMSetRef not on ModRq
                If Rate <> "" Then
                    ' The same precedence as in the add request applies: a non-empty Rate blocks
                    ' RatePercent whether or not Rate parses.
                    If Decimal.TryParse(Rate, tempDec) Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                ElseIf RatePercent <> "" Then
                    If Decimal.TryParse(RatePercent, tempDec) Then .CreateElement("RatePercent", .QBFormatPrice(Decimal.Parse(RatePercent)))
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' Amount is left out when Rate and Quantity are both non-empty. Rate "2.50",
                ' Quantity "4" and Amount "10.00" give only Quantity and Rate, while an empty Rate
                ' with Amount "10.00" gives Amount. The "0.00" text test applies first, as in the
                ' add request.
                If Amount <> "" And Amount <> "0.00" Then If Not (Rate <> "" And Quantity <> "") Then If Decimal.TryParse(Amount, tempDec) Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                'TaxAmount not on ModRq
                If gQBXmlVersion > 9 Then
                    ' The same version and multi-location preference gates as the add request.
                    If Preferences.IsMultiLocationInventoryEnabled Then
                        If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteRef", "", "", "")
                            If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                            If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
                            .EndAggregate("InventorySiteRef")
                        End If
                        If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                            .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                            If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                            If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                            .EndAggregate("InventorySiteLocationRef")
                        End If
                    End If
                End If
                ' The same version and tracking preference gates as the add request, with the same
                ' exact-text choice between serial and lot numbers.
                If gQBXmlVersion > 10 Then
                    If Preferences.IsTrackingOnPurchaseTransactionsEnabled Then
                        If Preferences.IsTrackingSerialOrLotNumber = "SerialNumber" Then
                            If SerialNumber <> "" Then
                                .CreateElement("SerialNumber", SerialNumber)
                            End If
                        ElseIf Preferences.IsTrackingSerialOrLotNumber = "LotNumber" Then
                            If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                        End If
                    End If
                End If
                ' Besides an unconvertible date, the exact text "0001-01-01 00:00:00", the
                ' smallest DateTime written in that pattern, is skipped, so that value is never
                ' sent as a service date.
                If ServiceDate <> "" Then If .QBFormatDate(ServiceDate) <> "" And ServiceDate <> "0001-01-01 00:00:00" Then .CreateElement("ServiceDate", .QBFormatDate(ServiceDate))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' The modify aggregate closes without any CreditCardTxnInfo or data extension
                ' elements.
                .EndAggregate("SalesReceiptLineMod")
            End With
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesReceiptLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Sends the line's custom fields to an existing sales receipt, with one complete request and
    ''' response per field, instead of inside the line XML. IDKEYUpdating is passed to
    ''' BuildDataExtMod and to error records, and TxnLineID picks the line. A failing field is
    ''' recorded and the loop moves on, so one bad field does not stop the rest.
    ''' </summary>
    Public Sub UpdateCustomFields(ByVal IDKEYUpdating As String)
        Try
            CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
            Dim CustomFieldSeqNum As Integer = 0
            ' Each pass writes a header, the DataExt body and a footer into gXmlBuilder and then
            ' sends them, so the steps must stay in this order for the request sent to be the one
            ' just built.
            For Each customfield In gCustomFieldList
                BuildXmlTableHeaderModRq("DataExt", CustomFieldSeqNum)
                ' When BuildDataExtMod returns False, the footer, the send and the response check
                ' are all skipped for that field.
                If Not BuildDataExtMod(customfield, CustomFieldSeqNum, "", "", "", "SalesReceipt", IDKEYUpdating, TxnLineID) Then
                    Continue For
                End If
                BuildXmlTableFooterModRq("DataExt")
                ' The reply lands in the shared gResponse, and GetAttributesFromModRs must run
                ' before the check below, which reads gStatusSeverity and gStatusMessage.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromModRs("DataExt")
                ' Only the severity "Error" is recorded, and any other severity passes silently;
                ' the recorded error carries the custom field value so the failing field can be
                ' identified.
                If gStatusSeverity = "Error" Then 'Checks for an error in the DataExtModRs response.
                    NewError(TableNameQB, "UpdateCustomFields", gStatusMessage & ". Custom Field: " & customfield, IDKEYUpdating)
                    glog.LogEntry(gError, "Error UpdateCustomFields. Table: " & TableNameQB & ". " & gStatusMessage & ". Custom Field: " & customfield, gMyName, False)
                End If
            Next
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesReceiptLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True as soon as any of the fifteen custom fields is non-empty. Only the empty string
    ''' counts as missing, so a value of spaces counts as data. A caller can use the result to skip
    ''' UpdateCustomFields when every field is empty.
    ''' </summary>
    Public Function CustomFieldsHaveData() As Boolean
        If CustomField1 <> "" Or CustomField2 <> "" Or CustomField3 <> "" Or CustomField4 <> "" Or CustomField5 <> "" Or CustomField6 <> "" Or CustomField7 <> "" Or CustomField8 <> "" Or CustomField9 <> "" Or CustomField10 <> "" Or CustomField11 <> "" Or CustomField12 <> "" Or CustomField13 <> "" Or CustomField14 <> "" Or CustomField15 <> "" Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
