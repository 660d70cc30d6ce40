''' <summary>
''' Holds one credit memo line as text fields and moves it between a database row and the QB request
''' XML. SetDataFromDB fills the fields from a row, turning DBNull into "" (or -1 for SeqNum).
''' BuildXml_AddRq and BuildXml_ModRq then read those fields and write a CreditMemoLineAdd or
''' CreditMemoLineMod aggregate through the shared gXmlBuilder, skipping every field left at "".
''' Every method catches its own exceptions, logs them through glog and records them with NewError
''' instead of rethrowing, so a caller sees a failure only through those records.
''' </summary>
Public Class CreditMemoLineRet
    ' These methods and properties will be used by the TxnBuilder to generically
    'process transactions. Make sure to make all your function/variable names consistent
    ' across all your code to take advantage of the TxnBuilder
    Public Const TableNameQB As String = "CreditMemoLineRet"
    ''' <summary>
    ''' Only TableNameQB is used inside this class, as the table name passed to NewError from each
    ''' Catch.
    ''' </summary>
    Public Const TableNameDB As String = "creditmemolineret"

    ' Add variables to store the return values
    Public TxnLineID As String = ""
    ''' <summary>
    ''' Every field is text, and "" means "no value": both builders test each field against ""
    ''' before writing its element, so a field left at "" never reaches the request.
    ''' </summary>
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    Public Desc As String = ""
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    ''' <summary>
    ''' When both Rate and RatePercent hold values, the builders send only Rate.
    ''' </summary>
    Public Rate As String = ""
    Public RatePercent As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Amount As String = ""
    Public TaxAmount As String = ""
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    ''' <summary>
    ''' At most one of SerialNumber and LotNumber is sent, chosen by a preference in the builders;
    ''' neither is sent for QB versions of 10 or below.
    ''' </summary>
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    Public ServiceDate As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public IsTaxable As String = ""
    Public Other1 As String = ""
    Public Other2 As String = ""


    ' CCTII_ CreditCardTxnInfo/CreditCardTxnInputInfo
    Public CCTII_CreditCardNumber As String = ""
    ''' <summary>
    ''' The credit card input and result fields are written only by BuildXml_AddRq; the modify
    ''' request leaves them out.
    ''' </summary>
    Public CCTII_ExpirationMonth As String = ""
    Public CCTII_ExpirationYear As String = ""
    Public CCTII_NameOnCard As String = ""
    Public CCTII_CreditCardAddress As String = ""
    Public CCTII_CreditCardPostalCode As String = ""
    Public CCTII_CommercialCardCode As String = ""
    Public CCTII_TransactionMode As String = ""
    Public CCTII_CreditCardTxnType As String = ""

    ' CCTRI_ CreditCardTxnInfo/CreditCardTxnResultInfo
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

    ''' <summary>
    ''' The fifteen custom fields are sent only by BuildXml_AddRq, as data extension entries
    ''' numbered from 1.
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

    ' Keys
    Public PARENT_IDKEY As String = ""
    ''' <summary>
    ''' PARENT_IDKEY and GroupPARENT_IDKEY are loaded from the row but neither builder writes them
    ''' to the XML.
    ''' </summary>
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 marks "no sequence number"; SetDataFromDB resets it to -1 when the column is DBNull.
    ''' </summary>
    Public SeqNum As Integer = -1


    ' Add a Method to Set Data into the Collection from the Database
    ' Do not Forget to Add an Instance to The Class in the TxnData.vb code.
    Public Sub SetDataFromDB(ByRef dr)
        ' dr is late-bound and read by column name, so every column named below must be present in
        ' the row. A missing column throws, the outer Catch logs it, and every field after the
        ' failing one keeps whatever value it held before the call, because the assignments stop
        ' partway.
        Try
            ' Each line follows one pattern: DBNull becomes "", and any other value is converted
            ' to text on assignment to the String field, so numbers and dates are stored as their
            ' string form.
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            ' The description column is "Desc" for SQLServer and Azure and "Description" for MySQL,
            ' QBFC and QBXML (no database has these two). There is no Case Else, so any other DbType leaves Desc holding
            ' whatever it held before this call rather than resetting it to "".
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.SQLServer
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.MySQL
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.Azure
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
                Case Enumerations.DatabaseType.QBFC
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Enumerations.DatabaseType.QBXML
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
            End Select
            ' Quantity, Rate, RatePercent and Amount are stored as text here and parsed back with
            ' Decimal.Parse only when a request is built, so text that cannot be parsed is
            ' accepted now and fails later in the builder.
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
            ' ServiceDate is also kept as text and read with Date.Parse in the builders, so a
            ' value that cannot be read as a date only fails when a request is built.
            If IsDBNull(dr("ServiceDate")) Then ServiceDate = "" Else ServiceDate = dr("ServiceDate")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("IsTaxable")) Then IsTaxable = "" Else IsTaxable = dr("IsTaxable")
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


            ' The parent keys are read last, after all data columns, so a missing data column
            ' leaves them unchanged.
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            ' SeqNum has its own Try so a bad sequence value does not reach the outer Catch; since
            ' it is the last read, every other field is already loaded when it fails.
            Try
                ' The value goes through CStr and Integer.Parse, so a stored 12 or "12" gives 12,
                ' while "12.5" or "abc" throws and SeqNum keeps its previous value, which is -1 on
                ' a fresh instance.
                If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(CStr(dr("SeqNum")))
            Catch ex As Exception
                ' This inner Catch only logs; unlike the outer Catch it does not call NewError, so
                ' a bad SeqNum is not recorded as an error for the line.
                glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Converting SeqNum", gMyName, False)
            End Try
        Catch ex As Exception
            ' Reached by a missing column or a failed conversion of any field other than SeqNum;
            ' the error is both logged and recorded under TableNameQB.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. CreditMemoLineRet", gMyName, False)
            NewError(TableNameQB, "SetDataFromDB", ex.Message, "")
        End Try
    End Sub
    ' Checks for Required Fields before Sending the XML to QB
    Public Sub CheckBeforeSend_AddRq(ByRef BeforeSend As String)
        ' BeforeSend is passed ByRef so that any exception message appended in the Catch reaches
        ' the caller's accumulated text.
        Try
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. CreditMemoLineRet", gMyName, False)
            BeforeSend += ex.Message
            NewError(TableNameQB, "CheckBeforeSend_AddRq", ex.Message, "")
        End Try
    End Sub

    ' Add the parameters for AddRq
    ' Do not Forget to Add an Instance to The Class in the TxnData.vb code.
    Public Sub BuildXml_AddRq()
        ' Writes one CreditMemoLineAdd aggregate into gXmlBuilder, opening it first and closing it
        ' last. The elements follow a fixed order, so moving a block changes the element order in
        ' the output. A value that Decimal.Parse, Date.Parse or DateTime.Parse cannot read raises
        ' an exception that jumps straight to the Catch, so no later element of this line is
        ' written.
        Try
            With gXmlBuilder
                '' CreditMemoLineAdd AGGREGATE
                .OpenAggregateOnly("CreditMemoLineAdd", "", "", "")

                '' ItemRef AGGREGATE - TxnLineAddGroup/LineAddAnyChoice/ItemLineAdd/ItemRef
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    ' FullName is written only when ListID is empty, so ListID wins: ListID "A"
                    ' with FullName "B" produces only a ListID element, while ListID "" with
                    ' FullName "B" produces only FullName.
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Quantity, Rate and Amount each go through a different formatter
                ' (QBFormatDecimal, QBFormatPrice, QBFormatDecimalTotal) after parsing, so each
                ' can be written in a different numeric form.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' Rate takes precedence: Rate "10" with RatePercent "5" writes only Rate 10, and
                ' RatePercent is written only when Rate is "".
                If Rate <> "" Then
                    .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                ElseIf RatePercent <> "" Then
                    ' RatePercent uses QBFormatPrice, the same formatter as Rate.
                    .CreateElement("RatePercent", .QBFormatPrice(Decimal.Parse(RatePercent)))
                End If

                '' ClassRef AGGREGATE - TxnLineAddGroup/LineAddAnyChoice/ItemLineAdd/ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                '' InventorySiteRef AGGREGATE - TxnLineAddGroup/LineAddAnyChoice/ItemLineAdd/InventorySiteRef
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If

                ' Unlike the other references, the site location writes ListID and FullName
                ' together when both hold values, with no precedence between them.
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If

                ' Serial and lot numbers are written only when gQBVersion is above 10 and purchase
                ' tracking is on; otherwise both fields are silently dropped.
                If gQBVersion > 10 Then
                    If Preferences.IsTrackingOnPurchaseTransactionsEnabled Then
                        ' The preference must equal "SerialNumber" or "LotNumber" exactly; any
                        ' other value writes neither element, even when the matching field holds
                        ' data.
                        If Preferences.IsTrackingSerialOrLotNumber = "SerialNumber" Then
                            If SerialNumber <> "" Then .CreateElement("SerialNumber", SerialNumber)
                        ElseIf Preferences.IsTrackingSerialOrLotNumber = "LotNumber" Then
                            If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                        End If
                    End If
                End If
                ' The date is parsed, turned back into text with CStr and then formatted by
                ' QBFormatDate, so any form Date.Parse accepts under the current culture ends up
                ' in the builder's date format.
                If ServiceDate <> "" Then .CreateElement("ServiceDate", .QBFormatDate(CStr(Date.Parse(ServiceDate))))

                '' SalesTaxCodeRef AGGREGATE -- TxnLineAddGroup/LineAddAnyChoice/ItemLineAdd/SalesTaxCodeRef
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If

                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)

                '' CreditMemoLineAdd -- CreditCardTxnInfo
                Dim CCTII As Boolean = False
                ' The input block counts as present only when card number, expiration month,
                ' expiration year and name on card all hold values; any one left at "" clears the
                ' flag.
                If CCTII_CreditCardNumber <> "" And CCTII_ExpirationMonth <> "" And CCTII_ExpirationYear <> "" And CCTII_NameOnCard <> "" Then
                    CCTII = True
                End If
                Dim CCTRI As Boolean = False
                ' The result block needs all six named fields. For example, a line with every
                ' result field set except PaymentStatus gets CCTRI = False, and no credit card
                ' data is written for it at all.
                If CCTRI_ResultCode <> "" And CCTRI_ResultMessage <> "" And CCTRI_CreditCardTransID <> "" And CCTRI_MerchantAccountNumber <> "" And CCTRI_PaymentStatus <> "" And CCTRI_TxnAuthorizationStamp <> "" Then
                    CCTRI = True
                End If
                ' The card aggregate is written only when personal data access is allowed and both
                ' the input and result flags are True; there is no path that writes just one of
                ' the two inner aggregates.
                If Preferences.IsPersonalDataAccessAllowed = True Then
                    If CCTII = True And CCTRI = True Then
                        .OpenAggregateOnly("CreditCardTxnInfo", "", "", "")
                        '' CreditCardTxnInputInfo
                        .OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                        ' The first four checks always pass here because CCTII already required
                        ' those fields; the remaining input fields are optional and are written
                        ' only when non-empty.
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
                        '' CreditCardTxnResultInfo
                        .OpenAggregateOnly("CreditCardTxnResultInfo", "", "", "")
                        ' As with the input block, the six fields required by CCTRI always pass
                        ' their checks here, and only the other result fields can be skipped.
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
                        ' The authorization time is parsed with DateTime.Parse and re-formatted
                        ' with QBFormatDateTime; text it cannot parse sends control to the Catch
                        ' with the card aggregates still open.
                        If CCTRI_TxnAuthorizationTime <> "" Then .CreateElement("TxnAuthorizationTime", .QBFormatDateTime(CStr(DateTime.Parse(CCTRI_TxnAuthorizationTime))))
                        If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                        If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
                        .EndAggregate("CreditCardTxnResultInfo")
                        .EndAggregate("CreditCardTxnInfo")
                    End If
                End If

                ' The fifteen custom fields are passed to CustomFieldsListMaker, and the loop
                ' below then reads the shared gCustomFieldList, so this call must stay directly
                ' before the loop.
                CustomFieldsListMaker(CustomField1, CustomField2, CustomField3, CustomField4, CustomField5, CustomField6, CustomField7, CustomField8, CustomField9, CustomField10, CustomField11, CustomField12, CustomField13, CustomField14, CustomField15)
                ' position runs from 1 and is passed to BuildDataExtAddLineRet as the entry
                ' number, while the list itself is indexed from 0, hence position - 1; when the
                ' list is empty the loop body never runs.
                For position As Integer = 1 To gCustomFieldList.Count
                    BuildDataExtAddLineRet(gCustomFieldList(position - 1), "Item", position)
                Next

                ' Closing here keeps the card aggregates and the data extension entries inside
                ' CreditMemoLineAdd.
                .EndAggregate("CreditMemoLineAdd")
            End With
        Catch ex As Exception
            ' The method name in the log and error text is "BuildXmlAddRq", without the underscore
            ' used in the Sub's own name.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. CreditMemoLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXmlAddRq", ex.Message, "")
        End Try
    End Sub

    ' Add the parameters for ModRq
    ' Do not Forget to Add an Instance to The Class in the TxnData.vb code.
    Public Sub BuildXml_ModRq()
        ' Writes one CreditMemoLineMod aggregate with the same field rules as the add request, but
        ' adds TxnLineID first and leaves out both the credit card data and the custom fields.
        ' Parse failures likewise jump to the Catch and stop the rest of the line.
        Try
            With gXmlBuilder
                .OpenAggregateOnly("CreditMemoLineMod", "", "", "")

                ' TxnLineID is written only when it holds a value, and it comes before every other
                ' element of the line.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)

                '' ItemRef AGGREGATE - TxnLineModGroup/LineModAnyChoice/ItemLineMod/ItemRef
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" And ItemRef_ListID = "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If

                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Quantity, Rate and Amount are parsed and formatted exactly as in BuildXml_AddRq,
                ' so both requests send the same numeric text for a given field value.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' Rate again takes precedence over RatePercent when both hold values.
                If Rate <> "" Then
                    .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                ElseIf RatePercent <> "" Then
                    .CreateElement("RatePercent", .QBFormatPrice(Decimal.Parse(RatePercent)))
                End If

                '' ClassRef AGGREGATE - TxnLineModGroup/LineModAnyChoice/ItemLineMod/ClassRef
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" And ClassRef_ListID = "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If

                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                '' InventorySiteRef AGGREGATE - TxnLineModGroup/LineModAnyChoice/ItemLineMod/InventorySiteRef
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" And InvSiteRef_ListID = "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If

                ' As in the add request, the site location writes both ListID and FullName when
                ' both are present.
                If InvSiteLocRef_ListID <> "" Or InvSiteLocRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If

                ' The serial and lot rules are the same as in the add request: version above 10,
                ' tracking on, and an exact preference string.
                If gQBVersion > 10 Then
                    If Preferences.IsTrackingOnPurchaseTransactionsEnabled Then
                        If Preferences.IsTrackingSerialOrLotNumber = "SerialNumber" Then
                            If SerialNumber <> "" Then .CreateElement("SerialNumber", SerialNumber)
                        ElseIf Preferences.IsTrackingSerialOrLotNumber = "LotNumber" Then
                            If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                        End If
                    End If
                End If
                ' ServiceDate goes through the same parse and re-format round trip as in the add
                ' request.
                If ServiceDate <> "" Then .CreateElement("ServiceDate", .QBFormatDate(CStr(Date.Parse(ServiceDate))))

                '' SalesTaxCodeRef AGGREGATE -- TxnLineModGroup/LineModAnyChoice/ItemLineMod/SalesTaxCodeRef
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" And SalesTaxCodeRef_ListID = "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If

                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)


                ' Nothing between Other2 and this close, so no card aggregate or data extension
                ' entry is ever part of a modify line.
                .EndAggregate("CreditMemoLineMod")
            End With
        Catch ex As Exception
            ' Logged under the Sub's own name, BuildXml_ModRq, and recorded with NewError under
            ' TableNameQB.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. CreditMemoLineRet", gMyName, False)
            NewError(TableNameQB, "BuildXml_ModRq", ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one of the fifteen custom fields is not "", and False only when
    ''' all fifteen are "".
    ''' </summary>
    Public Function CustomFieldsHaveData() As Boolean
        ' Or rather than OrElse, so all fifteen comparisons run even after one is True. A field
        ' holding only a space is not "" and counts as data.
        If CustomField1 <> "" _
            Or CustomField2 <> "" _
            Or CustomField3 <> "" _
            Or CustomField4 <> "" _
            Or CustomField5 <> "" _
            Or CustomField6 <> "" _
            Or CustomField7 <> "" _
            Or CustomField8 <> "" _
            Or CustomField9 <> "" _
            Or CustomField10 <> "" _
            Or CustomField11 <> "" _
            Or CustomField12 <> "" _
            Or CustomField13 <> "" _
            Or CustomField14 <> "" _
            Or CustomField15 <> "" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
