''' <summary>
''' Holds one bill-payment-by-check record as strings, where an empty string means the value is
''' absent. It also holds that record's applied-transaction lines, and it writes the body of an add
''' or modify request into the shared global XML builder.
''' </summary>
Public Class BillPaymentCheck

    '/* Add Request Response Set
    'Add Request Response -->> BillPaymentCheckAddRsType
    'Mod Request Response -->> BillPaymentCheckModRsType
    'Ret Request Response -->> BillPaymentCheckRetRsType
    '*/

    '/* element ordering Add and Mod request
    '<AddRq>
    '	<BillPaymentCheckAdd>
    '		<PayeeEntityRef>  <!-- optional -->
    '			<ListID> IDTYPE </ListID> <!-- optional -->
    '			<FullName> STRTYPE </FullName> <!-- optional -->
    '		</PayeeEntityRef>
    '		<APAccountRef>  <!-- optional -->
    '			<ListID> IDTYPE </ListID> <!-- optional -->
    '			<FullName> STRTYPE </FullName> <!-- optional -->
    '		</APAccountRef>
    '		<TxnDate> DATETYPE </TxnDate> <!-- optional -->
    '		<BankAccountRef>  <!-- optional -->
    '			<ListID> IDTYPE </ListID> <!-- optional -->
    '			<FullName> STRTYPE </FullName> <!-- optional -->
    '		</BankAccountRef>
    '        <IsToBePrinted> BOOLTYPE </IsToBePrinted> <!-- optional -->
    '		<RefNumber> STRTYPE </RefNumber> <!-- optional -->
    '		<Memo> STRTYPE </Memo> <!-- optional -->
    '		<ExchangeRate> AMTTYPE </ExchangeRate> <!-- optional -->
    '		<ExternalGUID> GUIDTYPE </ExternalGUID> <!-- optional -->
    '		<!-- AppliedToTxnAdd may repeat -->
    '		<AppliedToTxnAdd> <!-- optional, may repeat -->
    '			<TxnID> IDTYPE </TxnID>
    '			<PaymentAmount> AMTTYPE </PaymentAmount> <!-- optional -->
    '			<DiscountAccountRef>  <!-- optional -->
    '				<ListID> IDTYPE </ListID> <!-- optional -->
    '				<FullName> STRTYPE </FullName> <!-- optional -->
    '			</DiscountAccountRef>
    '			<DiscountAmount> AMTTYPE </DiscountAmount> <!-- optional -->
    '			<SetCredit> <!-- optional, may repeat -->
    '				<CreditTxnID> IDTYPE </CreditTxnID>
    '				<AppliedAmount> AMTTYPE </AppliedAmount>
    '			</SetCredit>
    '		</AppliedToTxnAdd>
    '	</BillPaymentCheckAdd>
    '	<IncludeRetElement> STRTYPE </IncludeRetElement> <!-- optional, may repeat -->
    '</AddRq>
    '<ModRq>
    '	<BillPaymentCheckMod>
    '		<TxnID> IDTYPE </TxnID>
    '		<EditSequence> STRTYPE </EditSequence>
    '		<BankAccountRef>  <!-- optional -->
    '			<ListID> IDTYPE </ListID> <!-- optional -->
    '			<FullName> STRTYPE </FullName> <!-- optional -->
    '		</BankAccountRef>
    '		<TxnDate> DATETYPE </TxnDate> <!-- optional -->
    '		<Amount> AMTTYPE </Amount> <!-- optional -->
    '      <IsToBePrinted> BOOLTYPE </IsToBePrinted> <!-- optional -->
    '		<RefNumber> STRTYPE </RefNumber> <!-- optional -->
    '    <ExchangeRate> AMTTYPE </ExchangeRate> <!-- optional -->
    '		<Memo> STRTYPE </Memo> <!-- optional -->
    '		<!-- AppliedToTxnMod may repeat -->
    '		<AppliedToTxnMod> <!-- optional, may repeat -->
    '			<TxnLineID> IDTYPE </TxnLineID>
    '			<PaymentAmount> AMTTYPE </PaymentAmount> <!-- optional -->
    '			<DiscountAccountRef>  <!-- optional -->
    '				<ListID> IDTYPE </ListID> <!-- optional -->
    '				<FullName> STRTYPE </FullName> <!-- optional -->
    '			</DiscountAccountRef>
    '			<DiscountAmount> AMTTYPE </DiscountAmount> <!-- optional -->
    '			<SetCredit> <!-- optional, may repeat -->
    '				<CreditTxnID> IDTYPE </CreditTxnID>
    '				<AppliedAmount> AMTTYPE </AppliedAmount>
    '			</SetCredit>
    '		</AppliedToTxnMod>
    '	</BillPaymentCheckMod>
    '	<IncludeRetElement> STRTYPE </IncludeRetElement> <!-- optional, may repeat -->
    '</ModRq>
    '*/

    '/* element ordering : Ret
    '<BillPaymentCheckRet> <!-- may repeat -->
    '	<TxnID> IDTYPE </TxnID>
    '	<TimeCreated> DATETIMETYPE </TimeCreated>
    '	<TimeModified> DATETIMETYPE </TimeModified>
    '	<EditSequence> STRTYPE </EditSequence>
    '	<TxnNumber> INTTYPE </TxnNumber> <!-- optional -->
    '	<PayeeEntityRef>  <!-- optional -->
    '		<ListID> IDTYPE </ListID> <!-- optional -->
    '		<FullName> STRTYPE </FullName> <!-- optional -->
    '	</PayeeEntityRef>
    '	<APAccountRef>  <!-- optional -->
    '		<ListID> IDTYPE </ListID> <!-- optional -->
    '		<FullName> STRTYPE </FullName> <!-- optional -->
    '	</APAccountRef>
    '	<TxnDate> DATETYPE </TxnDate> <!-- optional -->
    '	<BankAccountRef>  <!-- optional -->
    '		<ListID> IDTYPE </ListID> <!-- optional -->
    '		<FullName> STRTYPE </FullName> <!-- optional -->
    '	</BankAccountRef>
    '	<Amount> AMTTYPE </Amount> <!-- optional -->
    '	<CurrencyRef>   <!-- optional -->
    '     <ListID> IDTYPE </ListID><!-- optional -->
    '     <FullName> STRTYPE </FullName> <!-- optional -->
    '  </CurrencyRef>
    '  <ExchangeRate> AMTTYPE </ExchangeRate> <!-- optional -->
    '  <AmountInHomeCurrency> AMTTYPE </AmountInHomeCurrency> <!-- optional -->
    '	<RefNumber> STRTYPE </RefNumber> <!-- optional -->
    '	<Memo> STRTYPE </Memo> <!-- optional -->
    '	<Address>
    '		<Addr1> STRTYPE </Addr1> <!-- optional -->
    '		<Addr2> STRTYPE </Addr2> <!-- optional -->
    '		<Addr3> STRTYPE </Addr3> <!-- optional -->
    '		<Addr4> STRTYPE </Addr4> <!-- optional -->
    '		<Addr5> STRTYPE </Addr5> <!-- optional -->
    '		<City> STRTYPE </City> <!-- optional -->
    '		<State> STRTYPE </State> <!-- optional -->
    '		<PostalCode> STRTYPE </PostalCode> <!-- optional -->
    '		<Country> STRTYPE </Country> <!-- optional -->
    '		<Note> STRTYPE </Note> <!-- optional -->
    '	</Address>
    '	<IsToBePrinted> BOOLTYPE </IsToBePrinted> <!-- optional -->
    '	<ExternalGUID> GUIDTYPE </ExternalGUID> <!-- optional -->
    '	<!-- AppliedToTxnRet may repeat -->
    '	<AppliedToTxnRet> <!-- optional, may repeat -->
    '		<TxnType> ENUMTYPE </TxnType> <!-- used in both responses and GeneralDetailReport -->
    '		<TxnID> IDTYPE </TxnID>
    '		<TxnNumber> INTTYPE </TxnNumber> <!-- optional -->
    '		<RefNumber> STRTYPE </RefNumber> <!-- optional -->
    '		<RefNumberCaseSensitive> STRTYPE </RefNumberCaseSensitive> <!-- optional - used in GeneralDetailReport -->
    '		<TxnDate> DATETYPE </TxnDate>
    '		<Amount> AMTTYPE </Amount> <!-- optional -->
    '		<BalanceRemaining> AMTTYPE </BalanceRemaining> <!-- optional -->
    '		<CreditApplied> AMTTYPE </CreditApplied> <!-- optional -->
    '		<PaymentApplied> AMTTYPE </PaymentApplied> <!-- optional -->
    '		<DiscountApplied> AMTTYPE </DiscountApplied> <!-- optional -->
    '		<Other1> STRTYPE </Other1> <!-- optional - used in GeneralDetailReport -->
    '		<Other2> STRTYPE </Other2> <!-- optional - used in GeneralDetailReport -->
    '	</AppliedToTxnRet>
    '	<DataExtRet> <!-- optional, may repeat -->
    '		<OwnerID> GUIDTYPE </OwnerID> <!-- optional -->
    '		<DataExtName> STRTYPE </DataExtName>
    '		<DataExtType> ENUMTYPE </DataExtType>
    '		<DataExtValue> STRTYPE </DataExtValue>
    '	</DataExtRet>
    '</BillPaymentCheckRet>
    '*/

    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)

    Public TxnID As String = ""  '/* optional, identifies the billpaymentcheck*/
    Public TimeCreated As String = ""    '/* optional, identifies the time the billpaymentcheck was created*/
    Public TimeModified As String = ""   '/* optional, identifies the time the billpaymentcheck was last modified */
    Public EditSequence As String = ""   '/* optional, version number of billpaymentcheck, increments everytime billpaymentcheck is modified*/
    Public TxnNumber As String = ""  '/* optional, sequence number of the billpaymentcheck: 1,2,3, etc */

    Public PayeeEntityRef_ListID As String = ""  '/* optional - used in both Add and Mod requests and responses
    Public PayeeEntityRef_FullName As String = ""    '/* optional - used in both Add and Mod requests and responses

    Public APAccountRef_ListID As String = ""    '/* identifies the accounts payable account */
    Public APAccountRef_FullName As String = ""  '/* identifies the accounts payable account */

    Public TxnDate As String = ""    '/* optional, date billpaymentcheck was entered*/

    Public BankAccountRef_ListID As String = ""  '/* optional - used in both Add and Mod requests and responses
    Public BankAccountRef_FullName As String = ""    '/* optional - used in both Add and Mod requests and responses

    Public Amount As String = ""    '/* optional, amount to be paid (entered in foreign currency)*/

    Public CurrencyRef_ListID As String = ""  '/* optional - used for multicurrency companies only - returned in both Add and Mod responses */
    Public CurrencyRef_FullName As String = ""    '/* optional - used for multicurrency companies only - returned in both Add and Mod responses */

    Public ExchangeRate As String = ""  '/* optional - used for multicurrency companies only - used in both Add and Mod requests and responses*/
    Public AmountInHomeCurrency As String = ""   '/* optional - used for multicurrency companies only - returned in both Add and Mod responses */
    Public RefNumber As String = ""  '/* optional, reference number*/
    Public Memo As String = ""   '/* optional, memo text*/
    Public Address_Addr1 As String = ""   '/*optional, max length - 41*/
    Public Address_Addr2 As String = ""   '/*optional, max length - 41*/
    Public Address_Addr3 As String = ""   '/*optional, max length - 41*/
    Public Address_Addr4 As String = ""   '/*optional, max length - 41*/
    Public Address_Addr5 As String = ""   '/*optional, max length - 41*/
    Public Address_City As String = ""    '/*optional, max length - 31*/
    Public Address_State As String = ""   '/*optional, max length - 21*/
    Public Address_PostalCode As String = ""  '/*optional, max length - 13*/
    Public Address_Country As String = ""     '/*optional, max length - 31*/
    Public Address_Note As String = ""        '/*optional, max length - 41*/
    Public IsToBePrinted As String = ""   '/* optional, determines whether or not to print check on next QB printing run.  Default is true if not set.*/
    Public ExternalGUID As String = ""    '/* optional, not used by QB*/
    Public UserData As String = ""    '/* optional, not used by QB*/
    Public Operation As String = ""   '/* optional, not used by QB*/

    ''' <summary>
    ''' The row is late-bound, so every column named below must exist. A missing column throws, and
    ''' the catch logs it. Fields already read keep their new values, and the fields after the
    ''' failure keep whatever they held before.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            '/* TxnID */

            If IsDBNull(dr.Item("TxnID")) Then
                TxnID = ""
            Else
                TxnID = dr.Item("TxnID")
            End If

            ' Set before any other column is read, so that any failure later in this row, or in
            ' the checks and builders, is logged against this TxnID. If reading TxnID itself
            ' fails, the previous record's key is still in place.
            gIDKEYUpdating = TxnID 'this update is needed to avoid reporting the wrong successful index value

            '/* TimeCreated */

            If IsDBNull(dr.Item("TimeCreated")) Then
                TimeCreated = ""
            Else
                ' A non-string column value is converted implicitly to String here. Dates and
                ' numbers therefore arrive in their converted text form.
                TimeCreated = dr.Item("TimeCreated")
            End If

            '/* TimeModified */

            If IsDBNull(dr.Item("TimeModified")) Then
                TimeModified = ""
            Else
                TimeModified = dr.Item("TimeModified")
            End If

            '/* EditSequence */

            If IsDBNull(dr.Item("EditSequence")) Then
                EditSequence = ""
            Else
                EditSequence = dr.Item("EditSequence")
            End If

            '/* TxnNumber */

            If IsDBNull(dr.Item("TxnNumber")) Then
                TxnNumber = ""
            Else
                TxnNumber = dr.Item("TxnNumber")
            End If

            '/* PayeeEntityRef */

            If IsDBNull(dr.Item("PayeeEntityRef_ListID")) Then
                PayeeEntityRef_ListID = ""
            Else
                PayeeEntityRef_ListID = dr.Item("PayeeEntityRef_ListID")
            End If

            If IsDBNull(dr.Item("PayeeEntityRef_FullName")) Then
                PayeeEntityRef_FullName = ""
            Else
                PayeeEntityRef_FullName = dr.Item("PayeeEntityRef_FullName")
            End If

            '/* APAccountRef */

            If IsDBNull(dr.Item("APAccountRef_ListID")) Then
                APAccountRef_ListID = ""
            Else
                APAccountRef_ListID = dr.Item("APAccountRef_ListID")
            End If

            If IsDBNull(dr.Item("APAccountRef_FullName")) Then
                APAccountRef_FullName = ""
            Else
                APAccountRef_FullName = dr.Item("APAccountRef_FullName")
            End If

            '/* TxnDate */

            If IsDBNull(dr.Item("TxnDate")) Then
                TxnDate = ""
            Else
                TxnDate = dr.Item("TxnDate")
            End If

            '/* BankAccountRef */

            If IsDBNull(dr.Item("BankAccountRef_ListID")) Then
                BankAccountRef_ListID = ""
            Else
                BankAccountRef_ListID = dr.Item("BankAccountRef_ListID")
            End If

            If IsDBNull(dr.Item("BankAccountRef_FullName")) Then
                BankAccountRef_FullName = ""
            Else
                BankAccountRef_FullName = dr.Item("BankAccountRef_FullName")
            End If

            '/* Amount */

            If IsDBNull(dr.Item("Amount")) Then
                Amount = ""
            Else
                Amount = dr.Item("Amount")
            End If

            '/* CurrencyRef */

            If IsDBNull(dr.Item("CurrencyRef_ListID")) Then
                CurrencyRef_ListID = ""
            Else
                CurrencyRef_ListID = dr.Item("CurrencyRef_ListID")
            End If

            If IsDBNull(dr.Item("CurrencyRef_FullName")) Then
                CurrencyRef_FullName = ""
            Else
                CurrencyRef_FullName = dr.Item("CurrencyRef_FullName")
            End If

            '/* ExchangeRate */

            If IsDBNull(dr.Item("ExchangeRate")) Then
                ExchangeRate = ""
            Else
                ExchangeRate = dr.Item("ExchangeRate")
            End If

            '/* AmountInHomeCurrency */

            If IsDBNull(dr.Item("AmountInHomeCurrency")) Then
                AmountInHomeCurrency = ""
            Else
                AmountInHomeCurrency = dr.Item("AmountInHomeCurrency")
            End If

            '/* RefNumber */
            If IsDBNull(dr.Item("RefNumber")) Then
                RefNumber = ""
            Else
                RefNumber = dr.Item("RefNumber")
            End If

            '/* Memo */
            If IsDBNull(dr.Item("Memo")) Then
                Memo = ""
            Else
                Memo = dr.Item("Memo")
            End If

            '/* Address_Addr1 */
            If IsDBNull(dr.Item("Address_Addr1")) Then
                Address_Addr1 = ""
            Else
                Address_Addr1 = dr.Item("Address_Addr1")
            End If

            '/* Address_Addr2 */
            If IsDBNull(dr.Item("Address_Addr2")) Then
                Address_Addr2 = ""
            Else
                Address_Addr2 = dr.Item("Address_Addr2")
            End If

            '/* Address_Addr3 */
            If IsDBNull(dr.Item("Address_Addr3")) Then
                Address_Addr3 = ""
            Else
                Address_Addr3 = dr.Item("Address_Addr3")
            End If

            '/* Address_Addr4 */
            If IsDBNull(dr.Item("Address_Addr4")) Then
                Address_Addr4 = ""
            Else
                Address_Addr4 = dr.Item("Address_Addr4")
            End If

            '/* Address_Addr5 */
            If IsDBNull(dr.Item("Address_Addr5")) Then
                Address_Addr5 = ""
            Else
                Address_Addr5 = dr.Item("Address_Addr5")
            End If

            '/* Address_City */
            If IsDBNull(dr.Item("Address_City")) Then
                Address_City = ""
            Else
                Address_City = dr.Item("Address_City")
            End If

            '/* Address_State */
            If IsDBNull(dr.Item("Address_State")) Then
                Address_State = ""
            Else
                Address_State = dr.Item("Address_State")
            End If

            '/* Address_PostalCode */
            If IsDBNull(dr.Item("Address_PostalCode")) Then
                Address_PostalCode = ""
            Else
                Address_PostalCode = dr.Item("Address_PostalCode")
            End If

            '/* Address_Country */
            If IsDBNull(dr.Item("Address_Country")) Then
                Address_Country = ""
            Else
                Address_Country = dr.Item("Address_Country")
            End If

            '/* Address_Note */
            If IsDBNull(dr.Item("Address_Note")) Then
                Address_Note = ""
            Else
                Address_Note = dr.Item("Address_Note")
            End If

            '/* IsToBePrinted */
            If IsDBNull(dr.Item("IsToBePrinted")) Then
                IsToBePrinted = ""
            Else
                IsToBePrinted = dr.Item("IsToBePrinted")
            End If


            '/* ExternalGUID */
            If IsDBNull(dr.Item("ExternalGUID")) Then
                ExternalGUID = ""
            Else
                ExternalGUID = dr.Item("ExternalGUID")
            End If
            '/* UserData */
            If IsDBNull(dr.Item("UserData")) Then
                UserData = ""
            Else
                UserData = dr.Item("UserData")
            End If
            '/* Operation */
            If IsDBNull(dr.Item("Operation")) Then
                Operation = ""
            Else
                ' Stored in lower case, so mixed-case values in the table all yield the same
                ' Operation text. A null gives an empty string.
                Operation = LCase(dr.Item("Operation"))
            End If

        Catch ex As Exception

            ' The error is not rethrown, so the caller carries on with a partly filled object.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillPaymentCheck: " & gIDKEYUpdating, gMyName)
            NewError("BillPaymentCheck", "SetDataFromDB", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string when the record can be added. Otherwise it returns the failed-check
    ''' messages joined with no separator, or an exception message. The caller cannot tell these two
    ''' non-empty cases apart.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim checkResult As String = ""

            ' A payee is required for an add. Either ListID or FullName is enough, because the
            ' builder sends only one of them.
            If PayeeEntityRef_ListID = "" And _
              PayeeEntityRef_FullName = "" Then
                checkResult = checkResult & "To add a BillPaymentCheck, you need to enter a PayeeEntityRef ListID or FullName."
            End If

            ' An add needs at least one applied line. The modify check has no such rule, so a
            ' modify may carry no lines.
            If appliedToTxnRetList.Count = 0 Then
                checkResult = checkResult & "To add a BillPaymentCheck record, you need to add at least one AppliedToTxnRet."
            End If

            '/*LINERET - SET-DOWN FOR EACH SALES LINE GROUP*/
            For Each appliedtotxnitem As AppliedToTxnRet In appliedToTxnRetList
                ' Lines are checked in their current list order, before any sort by SeqNum, so
                ' their messages follow that order.
                appliedtotxnitem.CheckBeforeSend_AddRq(checkResult)
            Next

            Return checkResult

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName)
            NewError("BillPaymentCheck", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Same return rule as CheckBeforeSend_AddRq. TxnID and EditSequence are required here, because
    ''' BuildXml_ModRq silently skips them when they are empty.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim checkResult As String = ""

            If TxnID = "" Then
                checkResult = checkResult & "To update a BillPaymentCheck record, you have to provide a valid TxnID."
            End If

            If EditSequence = "" Then
                checkResult = checkResult & "To update a BillPaymentCheck record, you have to provide a valid EditSequence."
            End If

            '/*LINERET - SET-DOWN FOR EACH SALES LINE GROUP*/
            For Each appliedtotxnitem As AppliedToTxnRet In appliedToTxnRetList
                appliedtotxnitem.CheckBeforeSend_ModRq(checkResult)
            Next

            Return checkResult

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ".Method : CheckBeforeSend_ModRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName)
            NewError("BillPaymentCheck", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Writes the child elements into the global builder in the order the schema above requires, so
    ''' reordering these blocks gives an invalid request. The enclosing BillPaymentCheckAdd
    ''' aggregate is not opened here. An empty return means success.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try

            Dim myXmlBuilder As XMLBLDR
            ' This is the shared global builder, not a copy, so every element written here lands
            ' in whatever request the caller has open.
            myXmlBuilder = gXmlBuilder 'using global xmlbuilder

            '/* PayeeEntityRef */
            If PayeeEntityRef_ListID <> "" Or _
              PayeeEntityRef_FullName <> "" Then
                myXmlBuilder.OpenAggregateOnly("PayeeEntityRef", "", "", "")
                If PayeeEntityRef_ListID <> "" Then myXmlBuilder.CreateElement("ListID", PayeeEntityRef_ListID)
                ' ListID takes precedence. FullName is written only when ListID is empty, so a
                ' reference never carries both.
                If PayeeEntityRef_FullName <> "" And PayeeEntityRef_ListID = "" Then myXmlBuilder.CreateElement("FullName", PayeeEntityRef_FullName)
                myXmlBuilder.EndAggregate("PayeeEntityRef")
            End If

            '/* APAccountRef */
            If APAccountRef_ListID <> "" Or _
              APAccountRef_FullName <> "" Then
                myXmlBuilder.OpenAggregateOnly("APAccountRef", "", "", "")
                If APAccountRef_ListID <> "" Then myXmlBuilder.CreateElement("ListID", APAccountRef_ListID)
                If APAccountRef_FullName <> "" And APAccountRef_ListID = "" Then myXmlBuilder.CreateElement("FullName", APAccountRef_FullName)
                myXmlBuilder.EndAggregate("APAccountRef")
            End If

            '/* TxnDate */
            If TxnDate <> "" Then
                ' A date that QBFormatDate turns into an empty string causes TxnDate to be omitted
                ' entirely.
                If myXmlBuilder.QBFormatDate(TxnDate) <> "" Then myXmlBuilder.CreateElement("TxnDate", myXmlBuilder.QBFormatDate(TxnDate))
            End If

            '/* BankAccountRef */
            If BankAccountRef_ListID <> "" Or _
              BankAccountRef_FullName <> "" Then
                myXmlBuilder.OpenAggregateOnly("BankAccountRef", "", "", "")
                If BankAccountRef_ListID <> "" Then myXmlBuilder.CreateElement("ListID", BankAccountRef_ListID)
                If BankAccountRef_FullName <> "" And BankAccountRef_ListID = "" Then myXmlBuilder.CreateElement("FullName", BankAccountRef_FullName)
                myXmlBuilder.EndAggregate("BankAccountRef")
            End If


            '/* IsToBePrinted - in QBWin this tag can only be present if there is no RefNumber tag */
            If IsToBePrinted <> "" Then
                If myXmlBuilder.QBFormatBoolean(IsToBePrinted) = 1 Then
                    If IsToBePrinted <> "" Then myXmlBuilder.CreateElement("IsToBePrinted", myXmlBuilder.QBFormatBoolean(IsToBePrinted))
                Else
                    If RefNumber <> "" Then myXmlBuilder.CreateElement("RefNumber", RefNumber)
                End If
            Else
                If RefNumber <> "" Then myXmlBuilder.CreateElement("RefNumber", RefNumber)
            End If

            '/* Memo */
            If Memo <> "" Then myXmlBuilder.CreateElement("Memo", Memo)

            If ExchangeRate <> "" Then
                ' Decimal.Parse follows the current culture. Text that does not parse throws, and
                ' the method returns the exception message. Elements already written stay in the
                ' global builder.
                myXmlBuilder.CreateElement("ExchangeRate", myXmlBuilder.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If
            '/* ExternalGUID */
            If ExternalGUID <> "" Then myXmlBuilder.CreateElement("ExternalGUID", ExternalGUID)


            ' The sort replaces appliedToTxnRetList, so the new order persists after this call. It
            ' is also what the checks see on any later run.
            If gSortRecordsBySeqNum = True Then SortAppliedToTxnRetBySeqNum()

            '/*LINEADD - SET-DOWN FOR EACH SALES LINE GROUP*/
            For Each appliedtotxnitem As AppliedToTxnRet In appliedToTxnRetList
                appliedtotxnitem.BuildXml_AddRq()
            Next

            ' Only the local reference is cleared. The global builder and its contents are kept.
            myXmlBuilder = Nothing

            Return "" 'the string empty means OK

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". Method: BuildXmlAddRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName)
            NewError("BillPaymentCheck", "BuildXmlAddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Writes the modify body into the global builder, following the same rules as BuildXml_AddRq.
    ''' PayeeEntityRef, APAccountRef and ExternalGUID are never sent on modify, and Amount is sent
    ''' only here.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try

            Dim myXmlBuilder As XMLBLDR
            myXmlBuilder = gXmlBuilder 'using global xmlbuilder

            '/* Mandatory fields */
            '/* TxnID */
            If TxnID <> "" Then myXmlBuilder.CreateElement("TxnID", TxnID)
            '/* EditSequence */
            If EditSequence <> "" Then myXmlBuilder.CreateElement("EditSequence", EditSequence)

            '/* TxnDate */
            If TxnDate <> "" Then
                If myXmlBuilder.QBFormatDate(TxnDate) <> "" Then myXmlBuilder.CreateElement("TxnDate", myXmlBuilder.QBFormatDate(TxnDate))
            End If

            '/* BankAccountRef */
            If BankAccountRef_ListID <> "" Or _
             BankAccountRef_FullName <> "" Then
                myXmlBuilder.OpenAggregateOnly("BankAccountRef", "", "", "")
                If BankAccountRef_ListID <> "" Then myXmlBuilder.CreateElement("ListID", BankAccountRef_ListID)
                If BankAccountRef_FullName <> "" And BankAccountRef_ListID = "" Then myXmlBuilder.CreateElement("FullName", BankAccountRef_FullName)
                myXmlBuilder.EndAggregate("BankAccountRef")
            End If


            If Amount <> "" Then
                ' Amount goes through QBFormatDecimalTotal while ExchangeRate goes through
                ' QBFormatDecimal, so the two amounts are formatted by different methods.
                ' Non-numeric text throws, as it does for ExchangeRate.
                myXmlBuilder.CreateElement("Amount", myXmlBuilder.QBFormatDecimalTotal(Decimal.Parse(Amount)))
            End If

            If ExchangeRate <> "" Then
                myXmlBuilder.CreateElement("ExchangeRate", myXmlBuilder.QBFormatDecimal(Decimal.Parse(ExchangeRate)))
            End If

            '/* IsToBePrinted - in QBWin this tag can only be present if there is no RefNumber tag */
            If IsToBePrinted <> "" Then
                If myXmlBuilder.QBFormatBoolean(IsToBePrinted) = 1 Then
                    If IsToBePrinted <> "" Then myXmlBuilder.CreateElement("IsToBePrinted", myXmlBuilder.QBFormatBoolean(IsToBePrinted))
                Else
                    If RefNumber <> "" Then myXmlBuilder.CreateElement("RefNumber", RefNumber)
                End If
            Else
                If RefNumber <> "" Then myXmlBuilder.CreateElement("RefNumber", RefNumber)
            End If
            '/* Memo */
            If Memo <> "" Then myXmlBuilder.CreateElement("Memo", Memo)


            ' Lines are sorted before they are written, so the request follows SeqNum order
            ' whenever gSortRecordsBySeqNum is on.
            If gSortRecordsBySeqNum = True Then SortAppliedToTxnRetBySeqNum()

            '/*LINEMOD - SET-DOWN FOR EACH SALES LINE GROUP*/
            For Each appliedtotxnitem As AppliedToTxnRet In appliedToTxnRetList
                appliedtotxnitem.BuildXml_ModRq()
            Next

            myXmlBuilder = Nothing

            Return "" 'the string empty means OK

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName)
            NewError("BillPaymentCheck", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message

        End Try
    End Function
    ''' <summary>
    ''' Orders the lines by ascending SeqNum and moves lines with SeqNum -1 to the end. Lines with
    ''' equal SeqNum keep their original relative order. For example, lines A(3), B(-1), C(1), D(-1)
    ''' become C, A, B, D.
    ''' </summary>
    Private Sub SortAppliedToTxnRetBySeqNum()
        Try

            Dim tempresult As New List(Of AppliedToTxnRet)

            ' OrderBy is a stable sort, and -1 sorts ahead of every positive SeqNum. That is why
            ' the two loops below split the sorted result.
            tempresult = appliedToTxnRetList.OrderBy(Function(AppliedToTxnRet) AppliedToTxnRet.SeqNum).ToList()

            ' A new list object replaces the field, so any reference to the old list keeps the old
            ' order. Until both loops finish, the field holds only the lines added so far.
            appliedToTxnRetList = New List(Of AppliedToTxnRet)

            For Each appliedlinet As AppliedToTxnRet In tempresult
                If appliedlinet.SeqNum <> -1 Then
                    appliedToTxnRetList.Add(appliedlinet)
                End If
            Next
            ' This second pass appends the unsequenced lines in the order they had in the sorted
            ' result.
            For Each appliedlinet As AppliedToTxnRet In tempresult
                If appliedlinet.SeqNum = -1 Then
                    appliedToTxnRetList.Add(appliedlinet)
                End If
            Next

        Catch ex As Exception

            glog.LogEntry(gError, ex.Message & ". Method: SortAppliedToTxnRetBySeqNum. BillPaymentCheck: " & gIDKEYUpdating, gMyName)
            NewError("BillPaymentCheck", "SortAppliedToTxnRetBySeqNum", ex.Message, gIDKEYUpdating)

        End Try
    End Sub
End Class
