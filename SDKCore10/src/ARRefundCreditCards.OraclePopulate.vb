Partial Public Class ARRefundCreditCards
    ''' <summary>
    ''' Copies the refund rows in two passes. The first pass upserts each parent row into
    ''' arrefundcreditcard. The second pass sends the applied-to transactions of each parent into
    ''' appliedtotxnret. A failure on one row is logged and recorded through NewError, and the loop
    ''' moves on to the next row, so one bad record never stops the batch.
    ''' </summary>
    Private Sub OraclePopulate(_aRRefundCreditCardList As List(Of ARRefundCreditCard))
        ' cmd is declared outside the Try blocks so that each Catch can include the statement text
        ' in its log entry.
        Dim cmdCount As String = ""
        ' cmd becomes the CommandText of every UPDATE and INSERT, for parents and children alike,
        ' and is rebuilt from a fixed prefix each time. The count query keeps its own text in
        ' cmdCount.
        Dim cmd As String = ""
        ' strcmdc collects the column names of an INSERT and strcmdv the matching placeholders.
        ' Each field block appends to both and adds its parameter in the same step. That keeps the
        ' nth column, the nth placeholder and the nth parameter on the same field, and splitting a
        ' block apart would break that pairing.
        Dim strcmdc As String = ""
        Dim strcmdv As String = ""
        ' ret is reassigned only when the count query runs. When the query is skipped, the If
        ' below is decided by whatever ret already holds, and that is 0 for the first row.
        Dim ret As Object = 0
        ' total is a Long because it accumulates child counts across the whole list rather than
        ' per parent.
        Dim total As Long = 0
        ' _aRRefundCreditCardList must not be Nothing. For Each on Nothing throws before any Try
        ' is entered, so the exception leaves this method. An empty list runs neither loop body,
        ' raises no event and writes nothing.
        For Each dr As ARRefundCreditCard In _aRRefundCreditCardList
            ' The Try covers one parent from the cancel check to the child count. Any exception in
            ' between, whether from a date or amount conversion or from Oracle, abandons only this
            ' row, and the loop goes on with the next parent.
            Try
                ' Cancellation is checked once before each parent row. Rows already written are
                ' not undone by this method. Exit Sub also skips the second pass, so a cancel here
                ' leaves every parent in the list without its children sent.
                If gCancel = True Then
                    ' RaiseEvent runs its handlers synchronously, before Exit Sub. Handlers
                    ' therefore see gRowsAdded and gRowsUpdated exactly as they stood after the
                    ' last row that completed.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Raised once per parent row with the same text, just before its existence check.
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")
                ' The count query is the only place that sets ret, so this condition decides
                ' whether a row can be routed to UPDATE at all.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The count query has a single bind variable, so the positional binding that
                    ' governs the larger statements below plays no part here.
                    cmdCount = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = :TxnID"
                    ' The command runs on oConnOracle, which this method uses but never opens or
                    ' closes. It must be open before the call. If it is not, each statement fails
                    ' and is logged row by row.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(cmdCount, oConnOracle)
                    ' TxnID is bound as given. Oracle treats an empty string as NULL, and TxnID =
                    ' NULL is never true. A row with an empty TxnID therefore counts 0 and goes to
                    ' the INSERT branch.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", dr.TxnID))
                    ' COUNT(*) always returns exactly one row, so ret receives a number. It is 0
                    ' when no stored row has this TxnID and 1 when one does. If the table already
                    ' holds duplicates it is more than 1, and the UPDATE below then changes all of
                    ' them.
                    ret = commandOracle.ExecuteScalar()
                End If
                ' ret is an Object holding whatever ExecuteScalar returned. This comparison is
                ' therefore late-bound and relies on Option Strict being Off.
                If ret > 0 Then
                    ' ODP.NET binds parameters by position unless BindByName is set, and no
                    ' command here sets it. So in every statement below, the order of the
                    ' Parameters.Add calls must match the order in which the placeholders appear
                    ' in the text; the names do not pair them up. In this UPDATE, TxnID is added
                    ' last because its placeholder sits in the trailing WHERE. If the Add call and
                    ' the text fragment for any one field get out of step, every later value
                    ' shifts into the wrong column.
                    cmd = "UPDATE arrefundcreditcard Set "
                    ' The command is created without text or a connection. Both are attached at
                    ' the end of the With block, once the SET list and WHERE clause are complete.
                    ' The command from the count query is replaced here rather than reused.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()

                        ' TimeCreated is the only SET clause written without a leading comma, and
                        ' every later clause starts with one, so it has to stay first. When it is
                        ' empty, the leading comma of the next clause is removed before the WHERE
                        ' is appended. An empty field is left out of the SET list, so the stored
                        ' column keeps its value rather than being cleared.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, the Catch below logs it, and the whole row is skipped
                            ' with neither gRowsAdded nor gRowsUpdated changing.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            ' The space before the equals sign has no effect on the SQL.
                            ' TimeCreated is converted and sent whenever it is present, so an
                            ' UPDATE can rewrite the stored creation time.
                            cmd = cmd & "TimeCreated =:TimeCreated"
                        End If
                        ' TimeModified is the first clause written with a leading comma. With
                        ' TimeCreated empty and TimeModified set, cmd reads UPDATE
                        ' arrefundcreditcard Set ,TimeModified=:TimeModified until the Replace
                        ' below turns it into Set TimeModified=:TimeModified.
                        If dr.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            cmd = cmd & ",TimeModified=:TimeModified"
                        End If
                        ' EditSequence is bound as the raw string with no numeric conversion, so
                        ' the stored form is exactly the source text.
                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", dr.EditSequence))
                            cmd = cmd & ",EditSequence=:EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", dr.TxnNumber))
                            cmd = cmd & ",TxnNumber=:TxnNumber"
                        End If
                        ' Each reference is split into a ListID and a FullName column, and the two
                        ' are tested separately. An UPDATE can therefore change one half while the
                        ' stored other half stays as it was.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", dr.CustomerRef_ListID))
                            cmd = cmd & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", dr.CustomerRef_FullName))
                            cmd = cmd & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If dr.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID))
                            cmd = cmd & ",RefundFromAccountRef_ListID=:RefundFromAccountRef_ListID"
                        End If
                        If dr.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName))
                            cmd = cmd & ",RefundFromAccountRef_FullName=:RefundFromAccountRef_FullName"
                        End If
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_ListID", dr.ARAccountRef_ListID))
                            cmd = cmd & ",ARAccountRef_ListID=:ARAccountRef_ListID"
                        End If
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_FullName", dr.ARAccountRef_FullName))
                            cmd = cmd & ",ARAccountRef_FullName=:ARAccountRef_FullName"
                        End If
                        ' TxnDate goes through the same culture-dependent date parsing as
                        ' TimeCreated. Date-only text parses to midnight of that day, so the
                        ' parameter always carries a full DateTime.
                        If dr.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                            cmd = cmd & ",TxnDate=:TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", dr.RefNumber))
                            cmd = cmd & ",RefNumber=:RefNumber"
                        End If
                        If dr.TotalAmount <> "" Then
                            ' Convert.ToDecimal also parses with the current culture. Amount text
                            ' such as 12.50 reads as twelve and a half only under a culture whose
                            ' decimal separator is a period. A value that cannot be parsed sends
                            ' the row to the Catch like any other error.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(dr.TotalAmount)))
                            cmd = cmd & ",TotalAmount=:TotalAmount"
                        End If
                        ' The five address lines are independent optional columns. A source with
                        ' two lines sends only Address_Addr1 and Address_Addr2, and on update the
                        ' stored third to fifth lines stay as they were.
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", dr.Address_Addr1))
                            cmd = cmd & ",Address_Addr1=:Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", dr.Address_Addr2))
                            cmd = cmd & ",Address_Addr2=:Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", dr.Address_Addr3))
                            cmd = cmd & ",Address_Addr3=:Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", dr.Address_Addr4))
                            cmd = cmd & ",Address_Addr4=:Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", dr.Address_Addr5))
                            cmd = cmd & ",Address_Addr5=:Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", dr.Address_City))
                            cmd = cmd & ",Address_City=:Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", dr.Address_State))
                            cmd = cmd & ",Address_State=:Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", dr.Address_PostalCode))
                            cmd = cmd & ",Address_PostalCode=:Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", dr.Address_Country))
                            cmd = cmd & ",Address_Country=:Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", dr.Address_Note))
                            cmd = cmd & ",Address_Note=:Address_Note"
                        End If
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID))
                            cmd = cmd & ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                        End If
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName))
                            cmd = cmd & ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", dr.Memo))
                            cmd = cmd & ",Memo=:Memo"
                        End If
                        ' The card fields from here to CCTII_CreditCardTxnType are all bound as
                        ' strings. CCTII_ExpirationMonth and CCTII_ExpirationYear look numeric but
                        ' are not converted, so any conversion to the column type happens in the
                        ' database.
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber))
                            cmd = cmd & ",CCTII_CreditCardNumber=:CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", dr.CCTII_ExpirationMonth))
                            cmd = cmd & ",CCTII_ExpirationMonth=:CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", dr.CCTII_ExpirationYear))
                            cmd = cmd & ",CCTII_ExpirationYear=:CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", dr.CCTII_NameOnCard))
                            cmd = cmd & ",CCTII_NameOnCard=:CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress))
                            cmd = cmd & ",CCTII_CreditCardAddress=:CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode))
                            cmd = cmd & ",CCTII_CreditCardPostalCode=:CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode))
                            cmd = cmd & ",CCTII_CommercialCardCode=:CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", dr.CCTII_TransactionMode))
                            cmd = cmd & ",CCTII_TransactionMode=:CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType))
                            cmd = cmd & ",CCTII_CreditCardTxnType=:CCTII_CreditCardTxnType"
                        End If
                        ' The CCTRI block binds plain strings, like the card block above. The
                        ' exception is CCTRI_TxnAuthorizationTime, the only field in it converted
                        ' to a date.
                        If dr.CCTRI_ResultCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", dr.CCTRI_ResultCode))
                            cmd = cmd & ",CCTRI_ResultCode=:CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", dr.CCTRI_ResultMessage))
                            cmd = cmd & ",CCTRI_ResultMessage=:CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID))
                            cmd = cmd & ",CCTRI_CreditCardTransID=:CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber))
                            cmd = cmd & ",CCTRI_MerchantAccountNumber=:CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode))
                            cmd = cmd & ",CCTRI_AuthorizationCode=:CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", dr.CCTRI_AVSStreet))
                            cmd = cmd & ",CCTRI_AVSStreet=:CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", dr.CCTRI_AVSZip))
                            cmd = cmd & ",CCTRI_AVSZip=:CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch))
                            cmd = cmd & ",CCTRI_CardSecurityCodeMatch=:CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID))
                            cmd = cmd & ",CCTRI_ReconBatchID=:CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", dr.CCTRI_PaymentGroupingCode))
                            cmd = cmd & ",CCTRI_PaymentGroupingCode=:CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus))
                            cmd = cmd & ",CCTRI_PaymentStatus=:CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime)))
                            cmd = cmd & ",CCTRI_TxnAuthorizationTime=:CCTRI_TxnAuthorizationTime"
                        End If
                        ' Unlike CCTRI_TxnAuthorizationTime above, the stamp is passed as text
                        ' with no date conversion.
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", dr.CCTRI_TxnAuthorizationStamp))
                            cmd = cmd & ",CCTRI_TxnAuthorizationStamp=:CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", dr.CCTRI_ClientTransID))
                            cmd = cmd & ",CCTRI_ClientTransID=:CCTRI_ClientTransID"
                        End If
                        ' These two values are converted to Decimal, not Double. The parameter
                        ' therefore carries the exact digits of the text, as long as they fit
                        ' within Decimal's 28 to 29 significant digits.
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency)))
                            cmd = cmd & ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(dr.ExchangeRate)))
                            cmd = cmd & ",ExchangeRate=:ExchangeRate"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", dr.CurrencyRef_ListID))
                            cmd = cmd & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", dr.CurrencyRef_FullName))
                            cmd = cmd & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", dr.ExternalGUID))
                            cmd = cmd & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' UserData is written whenever it is non-empty. gSupportUserDataField is
                        ' not read here; above, it only helps decide whether the count query runs.
                        If dr.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", dr.UserData))
                            cmd = cmd & ",UserData=:UserData"
                        End If
                        ' Replace rewrites only the exact text Set followed by a comma, which
                        ' appears only when TimeCreated was empty. When TimeCreated is present,
                        ' the string already starts Set TimeCreated =:TimeCreated and Replace
                        ' finds nothing to change.
                        cmd = cmd.Replace("UPDATE arrefundcreditcard Set ,", "UPDATE arrefundcreditcard Set ")

                        ' The WHERE clause is appended only when TxnID is non-empty. The update
                        ' branch depends on TxnID being set, because without this clause the
                        ' statement carries no row filter at all.
                        If dr.TxnID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", dr.TxnID))
                            ' The WHERE text starts with a space because the last SET clause ends
                            ' directly in its placeholder name. Without the space, the placeholder
                            ' and WHERE would run together into one token.
                            cmd = cmd & " WHERE TxnID=:TxnID"
                        End If

                        ' Connection, type and text are assigned only after every parameter is in
                        ' place. ODP.NET reads them when the command executes, so their order
                        ' inside the With block does not matter, but all three must be set before
                        ' ExecuteNonQuery.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = cmd
                    End With
                    ' The affected-row count is discarded, so gRowsUpdated goes up even when the
                    ' statement matched no row.
                    commandOracle.ExecuteNonQuery()

                    ' Counts one per executed UPDATE statement, not per row changed in the table.
                    gRowsUpdated += 1
                Else
                    ' These builders are declared outside the loop and shared with the child pass,
                    ' so they must be emptied here. Otherwise this row's columns would be appended
                    ' to the previous row's list.
                    strcmdc = ""
                    strcmdv = ""
                    ' The column list opens with a space after the parenthesis. The closing text
                    ' added after the blocks supplies the matching space before the closing
                    ' parenthesis.
                    cmd = "INSERT INTO arrefundcreditcard ( "

                    ' A new command is created per row, so the count query's TxnID parameter and
                    ' the previous row's parameters cannot carry over. The Clear call below acts
                    ' on a collection that is already empty.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                    With commandOracle

                        .Parameters.Clear()

                        ' TxnID opens both the column list and the value list without a comma, and
                        ' every later entry starts with one. A well-formed INSERT therefore needs
                        ' TxnID to be non-empty and to stay first.
                        If dr.TxnID <> "" Then
                            ' TxnID comes first in the INSERT but last in the UPDATE. Here it is
                            ' an ordinary column rather than the WHERE filter. Under positional
                            ' binding, each statement only has to agree with its own text.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", dr.TxnID))
                            strcmdc &= "TxnID"
                            strcmdv &= ":TxnID"
                        End If

                        ' From here on, the INSERT blocks follow the UPDATE blocks field for
                        ' field. The two branches build separate lists, so a new column needs a
                        ' block in both; a column added to only one is written on that path alone.
                        If dr.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                            strcmdc &= ",TimeCreated"
                            strcmdv &= ",:TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                            strcmdc &= ",TimeModified"
                            strcmdv &= ",:TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", dr.EditSequence))
                            strcmdc &= ",EditSequence"
                            strcmdv &= ",:EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnNumber", dr.TxnNumber))
                            strcmdc &= ",TxnNumber"
                            strcmdv &= ",:TxnNumber"
                        End If
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_ListID", dr.CustomerRef_ListID))
                            strcmdc &= ",CustomerRef_ListID"
                            strcmdv &= ",:CustomerRef_ListID"
                        End If
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomerRef_FullName", dr.CustomerRef_FullName))
                            strcmdc &= ",CustomerRef_FullName"
                            strcmdv &= ",:CustomerRef_FullName"
                        End If
                        If dr.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID))
                            strcmdc &= ",RefundFromAccountRef_ListID"
                            strcmdv &= ",:RefundFromAccountRef_ListID"
                        End If
                        If dr.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName))
                            strcmdc &= ",RefundFromAccountRef_FullName"
                            strcmdv &= ",:RefundFromAccountRef_FullName"
                        End If
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_ListID", dr.ARAccountRef_ListID))
                            strcmdc &= ",ARAccountRef_ListID"
                            strcmdv &= ",:ARAccountRef_ListID"
                        End If
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ARAccountRef_FullName", dr.ARAccountRef_FullName))
                            strcmdc &= ",ARAccountRef_FullName"
                            strcmdv &= ",:ARAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                            strcmdc &= ",TxnDate"
                            strcmdv &= ",:TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", dr.RefNumber))
                            strcmdc &= ",RefNumber"
                            strcmdv &= ",:RefNumber"
                        End If
                        If dr.TotalAmount <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmount", Convert.ToDecimal(dr.TotalAmount)))
                            strcmdc &= ",TotalAmount"
                            strcmdv &= ",:TotalAmount"
                        End If
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr1", dr.Address_Addr1))
                            strcmdc &= ",Address_Addr1"
                            strcmdv &= ",:Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr2", dr.Address_Addr2))
                            strcmdc &= ",Address_Addr2"
                            strcmdv &= ",:Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr3", dr.Address_Addr3))
                            strcmdc &= ",Address_Addr3"
                            strcmdv &= ",:Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr4", dr.Address_Addr4))
                            strcmdc &= ",Address_Addr4"
                            strcmdv &= ",:Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Addr5", dr.Address_Addr5))
                            strcmdc &= ",Address_Addr5"
                            strcmdv &= ",:Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_City", dr.Address_City))
                            strcmdc &= ",Address_City"
                            strcmdv &= ",:Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_State", dr.Address_State))
                            strcmdc &= ",Address_State"
                            strcmdv &= ",:Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_PostalCode", dr.Address_PostalCode))
                            strcmdc &= ",Address_PostalCode"
                            strcmdv &= ",:Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Country", dr.Address_Country))
                            strcmdc &= ",Address_Country"
                            strcmdv &= ",:Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Address_Note", dr.Address_Note))
                            strcmdc &= ",Address_Note"
                            strcmdv &= ",:Address_Note"
                        End If
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID))
                            strcmdc &= ",PaymentMethodRef_ListID"
                            strcmdv &= ",:PaymentMethodRef_ListID"
                        End If
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName))
                            strcmdc &= ",PaymentMethodRef_FullName"
                            strcmdv &= ",:PaymentMethodRef_FullName"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Memo", dr.Memo))
                            strcmdc &= ",Memo"
                            strcmdv &= ",:Memo"
                        End If
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber))
                            strcmdc &= ",CCTII_CreditCardNumber"
                            strcmdv &= ",:CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationMonth", dr.CCTII_ExpirationMonth))
                            strcmdc &= ",CCTII_ExpirationMonth"
                            strcmdv &= ",:CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_ExpirationYear", dr.CCTII_ExpirationYear))
                            strcmdc &= ",CCTII_ExpirationYear"
                            strcmdv &= ",:CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_NameOnCard", dr.CCTII_NameOnCard))
                            strcmdc &= ",CCTII_NameOnCard"
                            strcmdv &= ",:CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress))
                            strcmdc &= ",CCTII_CreditCardAddress"
                            strcmdv &= ",:CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode))
                            strcmdc &= ",CCTII_CreditCardPostalCode"
                            strcmdv &= ",:CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode))
                            strcmdc &= ",CCTII_CommercialCardCode"
                            strcmdv &= ",:CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_TransactionMode", dr.CCTII_TransactionMode))
                            strcmdc &= ",CCTII_TransactionMode"
                            strcmdv &= ",:CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType))
                            strcmdc &= ",CCTII_CreditCardTxnType"
                            strcmdv &= ",:CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultCode", dr.CCTRI_ResultCode))
                            strcmdc &= ",CCTRI_ResultCode"
                            strcmdv &= ",:CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ResultMessage", dr.CCTRI_ResultMessage))
                            strcmdc &= ",CCTRI_ResultMessage"
                            strcmdv &= ",:CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID))
                            strcmdc &= ",CCTRI_CreditCardTransID"
                            strcmdv &= ",:CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber))
                            strcmdc &= ",CCTRI_MerchantAccountNumber"
                            strcmdv &= ",:CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode))
                            strcmdc &= ",CCTRI_AuthorizationCode"
                            strcmdv &= ",:CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSStreet", dr.CCTRI_AVSStreet))
                            strcmdc &= ",CCTRI_AVSStreet"
                            strcmdv &= ",:CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_AVSZip", dr.CCTRI_AVSZip))
                            strcmdc &= ",CCTRI_AVSZip"
                            strcmdv &= ",:CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch))
                            strcmdc &= ",CCTRI_CardSecurityCodeMatch"
                            strcmdv &= ",:CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID))
                            strcmdc &= ",CCTRI_ReconBatchID"
                            strcmdv &= ",:CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentGroupingCode", dr.CCTRI_PaymentGroupingCode))
                            strcmdc &= ",CCTRI_PaymentGroupingCode"
                            strcmdv &= ",:CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus))
                            strcmdc &= ",CCTRI_PaymentStatus"
                            strcmdv &= ",:CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime)))
                            strcmdc &= ",CCTRI_TxnAuthorizationTime"
                            strcmdv &= ",:CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_TxnAuthorizationStamp", dr.CCTRI_TxnAuthorizationStamp))
                            strcmdc &= ",CCTRI_TxnAuthorizationStamp"
                            strcmdv &= ",:CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CCTRI_ClientTransID", dr.CCTRI_ClientTransID))
                            strcmdc &= ",CCTRI_ClientTransID"
                            strcmdv &= ",:CCTRI_ClientTransID"
                        End If
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency)))
                            strcmdc &= ",TotalAmountInHomeCurrency"
                            strcmdv &= ",:TotalAmountInHomeCurrency"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExchangeRate", Convert.ToDecimal(dr.ExchangeRate)))
                            strcmdc &= ",ExchangeRate"
                            strcmdv &= ",:ExchangeRate"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", dr.CurrencyRef_ListID))
                            strcmdc &= ",CurrencyRef_ListID"
                            strcmdv &= ",:CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", dr.CurrencyRef_FullName))
                            strcmdc &= ",CurrencyRef_FullName"
                            strcmdv &= ",:CurrencyRef_FullName"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", dr.ExternalGUID))
                            strcmdc &= ",ExternalGUID"
                            strcmdv &= ",:ExternalGUID"
                        End If
                        ' UserData closes the column list. The closing parenthesis and the VALUES
                        ' text are joined in one step after all the blocks, so any new column
                        ' block must go before that line.
                        If dr.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", dr.UserData))
                            strcmdc &= ",UserData"
                            strcmdv &= ",:UserData"
                        End If
                        ' With only TxnID and TotalAmount set, this yields INSERT INTO
                        ' arrefundcreditcard ( TxnID,TotalAmount ) VALUES ( :TxnID,:TotalAmount ),
                        ' with two parameters added in that same order.
                        cmd &= strcmdc & " ) VALUES ( " & strcmdv & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = cmd

                    End With
                    ' Any error Oracle raises for the INSERT throws here into the Catch.
                    ' gRowsAdded is then not incremented, and the row is not retried as an UPDATE.
                    commandOracle.ExecuteNonQuery()

                    ' Counts one per executed INSERT. This count and gRowsUpdated together drive
                    ' the RecordEvent progress below.
                    gRowsAdded += 1
                End If

                ' Only rows whose statement succeeded are counted. After any failure, the first
                ' number stays below gtotalRecord at the end of the pass.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' total sums the child counts of the parents written successfully in this pass,
                ' and it is passed as the second argument of ChildRecordEvent below. A parent
                ' whose write failed adds nothing here, but its children are still sent in the
                ' second pass.
                total = total + dr.appliedToTxnRetList.Count
            Catch ex As Exception
                ' cmd holds statement text with placeholders, not the bound values. If the count
                ' query throws, cmd still holds the previous row's statement, or an empty string
                ' for the first row.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dr.TxnID & ". " & cmd & " " & ex.Message, gMyName, False)
                ' Parent failures are recorded under TableNameQB, while child failures below use
                ' the literal AppliedToTxnRet. The first argument therefore tells errors from the
                ' two tables apart.
                NewError(TableNameQB, "Populating Oracle ", ex.Message, dr.TxnID)
            End Try
        Next

        ' The second pass starts only after every parent has been attempted, so no child row goes
        ' in before its parent's upsert. It walks the same list, including parents whose own write
        ' failed.
        For Each dr As ARRefundCreditCard In _aRRefundCreditCardList
            ' The flag is read per parent, so when it is off this loop still runs through the list
            ' but sends nothing.
            If gSupportSubTablesPopulate = True Then
                ' Parents with an empty list are passed over with no cancel check, no delete call
                ' and no event. Any child rows already stored for them are left as they are.
                If dr.appliedToTxnRetList.Count > 0 Then

                    ' In this pass, cancellation is checked only for parents that have children,
                    ' and only between parents. Once a parent's children have started, all of them
                    ' are sent.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' No ChildTableEvent with a table name has been raised yet for this
                        ' parent. Leaving here therefore never strands a handler holding a table
                        ' name without the matching empty-string reset.
                        Exit Sub
                    End If

                    ' Children are only ever inserted here, never matched or updated. This call
                    ' runs once per parent, before any of its children are inserted, and it is the
                    ' step that stands between a rerun and repeated child rows.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' ChildTableEvent is raised with the table name here and with an empty string
                    ' once this parent's children are done. A handler sees that pair once for each
                    ' parent that has children.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: " & "AppliedToTxnRet")

                    ' chdCnt is declared inside the parent loop, so it starts from 0 for each
                    ' parent and never sums across parents.
                    Dim chdCnt As Long = 0
                    For Each dr2 As AppliedToTxnRet In dr.appliedToTxnRetList

                        ' Each child has its own Try. A failure skips only that child, and the
                        ' parent's remaining children are still sent.
                        Try
                            ' chdCnt is raised before the insert, so it counts attempts. A child
                            ' that then fails has already been reported through ChildRecordEvent.
                            chdCnt += 1

                            ' chdCnt restarts at 1 for each parent, while total is the child sum
                            ' built in the first pass. For parents with 2 and 3 children, the
                            ' first parent reports 1 of 5, then 2 of 5.
                            RaiseEvent ChildRecordEvent(chdCnt, total)

                            ' The builders still hold text from the parent pass or from the
                            ' previous child, so they are reset here. cmd is reassigned so that a
                            ' logged failure shows this child's statement.
                            strcmdc = ""
                            strcmdv = ""
                            cmd = "INSERT INTO appliedtotxnret ( "
                            ' A new command per child keeps the previous child's parameters from
                            ' carrying over into this statement.
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand

                            With commandOracle

                                .Parameters.Clear()

                                ' As in the parent insert, TxnID opens both lists without a comma,
                                ' so a well-formed child statement needs it non-empty.
                                If dr2.TxnID <> "" Then
                                    ' The child's own TxnID is bound here. dr.TxnID, which keys
                                    ' the delete call above, does not appear anywhere in this
                                    ' statement.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnID", dr2.TxnID))
                                    strcmdc &= "TxnID"
                                    strcmdv &= ":TxnID"
                                End If
                                If dr2.TxnType <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnType", dr2.TxnType))
                                    strcmdc &= ",TxnType"
                                    strcmdv &= ",:TxnType"
                                End If
                                ' Child TxnDate uses the same culture-dependent date parsing as
                                ' the parent. A failure here skips only this child.
                                If dr2.TxnDate <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TxnDate", Convert.ToDateTime(dr2.TxnDate)))
                                    strcmdc &= ",TxnDate"
                                    strcmdv &= ",:TxnDate"
                                End If
                                If dr2.RefNumber <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefNumber", dr2.RefNumber))
                                    strcmdc &= ",RefNumber"
                                    strcmdv &= ",:RefNumber"
                                End If
                                ' This field and the money fields down to DiscountAmount are each
                                ' converted with Convert.ToDecimal. If any one of them fails to
                                ' parse, the whole child row is dropped, not just that column.
                                If dr2.BalanceRemaining <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BalanceRemaining", Convert.ToDecimal(dr2.BalanceRemaining)))
                                    strcmdc &= ",BalanceRemaining"
                                    strcmdv &= ",:BalanceRemaining"
                                End If
                                If dr2.CreditRemaining <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemaining", Convert.ToDecimal(dr2.CreditRemaining)))
                                    strcmdc &= ",CreditRemaining"
                                    strcmdv &= ",:CreditRemaining"
                                End If
                                If dr2.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(dr2.CreditRemainingInHomeCurrency)))
                                    strcmdc &= ",CreditRemainingInHomeCurrency"
                                    strcmdv &= ",:CreditRemainingInHomeCurrency"
                                End If
                                If dr2.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(dr2.RefundAmountInHomeCurrency)))
                                    strcmdc &= ",RefundAmountInHomeCurrency"
                                    strcmdv &= ",:RefundAmountInHomeCurrency"
                                End If


                                If dr2.Amount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Amount", Convert.ToDecimal(dr2.Amount)))
                                    strcmdc &= ",Amount"
                                    strcmdv &= ",:Amount"
                                End If
                                If dr2.DiscountAmount <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAmount", Convert.ToDecimal(dr2.DiscountAmount)))
                                    strcmdc &= ",DiscountAmount"
                                    strcmdv &= ",:DiscountAmount"
                                End If
                                ' The discount account and class references are plain strings in
                                ' ListID and FullName pairs, each tested on its own. A child can
                                ' therefore carry one half of a pair without the other.
                                If dr2.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_ListID", dr2.DiscountAccountRef_ListID))
                                    strcmdc &= ",DiscountAccountRef_ListID"
                                    strcmdv &= ",:DiscountAccountRef_ListID"
                                End If
                                If dr2.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountAccountRef_FullName", dr2.DiscountAccountRef_FullName))
                                    strcmdc &= ",DiscountAccountRef_FullName"
                                    strcmdv &= ",:DiscountAccountRef_FullName"
                                End If
                                If dr2.DiscountClassRef_ListID <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_ListID", dr2.DiscountClassRef_ListID))
                                    strcmdc &= ",DiscountClassRef_ListID"
                                    strcmdv &= ",:DiscountClassRef_ListID"
                                End If
                                If dr2.DiscountClassRef_FullName <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DiscountClassRef_FullName", dr2.DiscountClassRef_FullName))
                                    strcmdc &= ",DiscountClassRef_FullName"
                                    strcmdv &= ",:DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is taken from the child object as it stands. This
                                ' loop never copies dr.TxnID into it, so the link to the refund
                                ' row is whatever the child already carried.
                                If dr2.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", dr2.PARENT_IDKEY))
                                    strcmdc &= ",PARENT_IDKEY"
                                    strcmdv &= ",:PARENT_IDKEY"
                                End If
                                ' A value of -1 marks a missing sequence number and leaves the
                                ' column out. SeqNum is sent as text, so conversion to the
                                ' column's type is left to the database.
                                If dr2.SeqNum <> -1 Then
                                    ' SeqNum is the only child field tested against -1 instead of
                                    ' an empty string, so 0 and every other value are sent. SeqNum
                                    ' 0 adds the column, while -1 leaves it out.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", dr2.SeqNum.ToString))
                                    strcmdc &= ",SeqNum"
                                    strcmdv &= ",:SeqNum"
                                End If


                                ' With TxnID, Amount and SeqNum set, this produces INSERT INTO
                                ' appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' :TxnID,:Amount,:SeqNum ), with the three parameters added in
                                ' that order.
                                cmd &= strcmdc & " ) VALUES ( " & strcmdv & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = cmd

                            End With
                            ' A successful child insert increments no counter. gRowsAdded and
                            ' gRowsUpdated count parent rows only, and child progress is reported
                            ' solely through ChildRecordEvent.
                            commandOracle.ExecuteNonQuery()

                        Catch ex As Exception
                            ' dr2.TxnID is the child's own TxnID, not the refund's, so this log
                            ' line does not name the parent refund. A failed child does not stop
                            ' its siblings.
                            glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dr2.TxnID & ". " & cmd & " " & ex.Message, gMyName, False)
                            NewError("AppliedToTxnRet", "Populating Oracle ", ex.Message, dr2.TxnID)
                        End Try

                    Next

                    ' Every child error is caught inside the inner loop, so this reset follows the
                    ' table name even when every child failed.
                    RaiseEvent ChildTableEvent("")
                End If

            End If


        Next
    End Sub


End Class
