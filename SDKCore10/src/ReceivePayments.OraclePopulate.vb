Option Strict Off
Option Explicit On

Imports Oracle.ManagedDataAccess.Client

Partial Public Class ReceivePayments

    ''' <summary>
    ''' Writes each payment in the list to the receivepayment table, updating the row whose
    ''' TxnID matches or inserting a new one, and then, if gSupportSubTablesPopulate is set,
    ''' replaces each payment's appliedtotxnret child rows in a second pass. One failing payment
    ''' is logged and skipped, and the loop goes on with the next one. Cancelling stops the
    ''' method at the next payment, and rows already written stay written.
    ''' </summary>
    Private Sub OraclePopulate(_receivePaymentList As List(Of ReceivePayment))
        ' Holds only the existence-check SELECT. The Catch blocks log sSQLcmd_update instead, so
        ' when the COUNT query fails, the log line does not include this text.
        Dim sSQLcmd As String = ""
        ' One buffer is shared by the UPDATE, the parent INSERT and every child INSERT in both
        ' passes. The error log prints whatever it holds when an exception is thrown, so what it
        ' contains at any moment depends on which statement was started last.
        Dim sSQLcmd_update As String = ""
        ' Placeholder list for an INSERT, kept in step with sSQLcmdCol and with the parameter
        ' collection. It is emptied before each parent insert and each child insert. The update
        ' path never reads it.
        Dim sSQLcmdValues As String = ""
        ' Column list for an INSERT. After a payment supplies TxnID and TotalAmount, it reads
        ' "TxnID,TotalAmount" while sSQLcmdValues reads ":TxnID,:TotalAmount", and the two
        ' parameters sit in that same order in the command.
        Dim sSQLcmdCol As String = ""
        ' Starts at 0 so that, when no existence check runs, the comparison below takes the
        ' insert branch. It is set only by the existence check and is not reset between
        ' payments. With Option Strict Off, the later "result > 0" compares this Object to an
        ' integer through late binding.
        Dim result As Object = 0
        ' Running total of applied-to rows for every payment whose parent row was written in
        ' the first pass. The child pass uses it as the total in its progress events.
        Dim AppliedToTxnRetCount As Long = 0

        'loop through collection for Oracle db table
        For Each dr As ReceivePayment In _receivePaymentList

            ' Each payment gets its own Try, so a parse or database error affects only that
            ' payment and the For Each moves on to the next.
            Try

                ' Cancellation is checked once per payment, before any SQL for it is built. A
                ' payment whose statement has already been sent is finished before the flag is
                ' seen.
                If gCancel = True Then
                    'stop processing
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves the whole method, so cancelling during this first pass
                    ' also skips the child-row pass for every payment, including the ones
                    ' already written.
                    Exit Sub
                Else

                    ' Cleared per payment so the error log in the Catch never shows the
                    ' statement built for the previous payment. If the existence check fails,
                    ' the log shows no SQL at all.
                    sSQLcmd_update = ""

                    ' Raised once for each payment that gets past the cancel check, before the
                    ' existence query runs, so a listener also sees it for payments that fail
                    ' later.
                    RaiseEvent StatusEvent("Sending to database: ReceivePayment")
                    'check to see if the record already exist
                    '   if exist then update
                    '   else insert
                    'Only if   flag to support UserData=true or this is refresh with no add append
                    If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                        'check to see if the record already exist if exist update else insert
                        sSQLcmd = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = :TxnID"
                        ' COUNT(*) on TxnID decides between UPDATE and INSERT. Any count above
                        ' zero takes the update path.
                        commandOracle = New OracleCommand(sSQLcmd, oConnOracle)
                        ' A Nothing TxnID is sent as an empty string instead of Nothing, so
                        ' the parameter always has a value.
                        commandOracle.Parameters.Add(New OracleParameter("TxnID", If(dr.TxnID, "")))
                        ' ExecuteScalar returns the first column of the first row, here the count,
                        ' which is stored as an Object. This method never changes the three flags
                        ' tested above. With them unchanged, either every payment gets its own
                        ' count here, or none does and result stays 0, which sends every payment
                        ' to the insert path.
                        result = commandOracle.ExecuteScalar()
                        ' Disposing the command leaves oConnOracle as it is. This method neither
                        ' opens nor closes the connection, and it hands the same connection to the
                        ' UPDATE or INSERT built next. The connection must therefore already be
                        ' open for any statement in this method to succeed.
                        commandOracle.Dispose()
                    End If
                    'instead of using positional parameters, we'll use named parameters
                    'this makes it more obvious when there's a mismatch (look at CustomerRet TimeCreated)

                    If result > 0 Then
                        '------------------------------------------------------------------------
                        'update the table
                        sSQLcmd_update = "UPDATE receivepayment Set "

                        ' OracleCommand binds parameters by position unless BindByName is set,
                        ' and it is not set here. Each Parameters.Add must therefore come in
                        ' the same order as its placeholder in the text, and every block below
                        ' keeps the two together. For a payment where only TxnID, TimeCreated
                        ' and TotalAmount are filled, the text becomes "UPDATE receivepayment
                        ' Set TimeCreated
                        ' =:TimeCreated,TotalAmount=:TotalAmount WHERE
                        ' TxnID=:TxnID", with three parameters in that same order.
                        commandOracle = New OracleCommand
                        ' commandOracle is declared outside this method and shared by both passes.
                        ' Each With block fills a freshly created command, and the Catch blocks
                        ' dispose whichever command the field points to when an error arrives.
                        With commandOracle
                            ' The command was created one line earlier, so its collection is
                            ' already empty and the first Add below always takes position one.
                            .Parameters.Clear()
                            ' Only this entry is appended without a leading comma, and every
                            ' later entry starts with one. Keep this column first when
                            ' reordering or adding columns; without it, the leading comma is
                            ' removed before the WHERE is appended. In Visual Basic, a Nothing
                            ' string compares equal to "", so a field that is Nothing is
                            ' skipped the same way as an empty one.
                            If dr.TimeCreated <> "" Then
                                ' Convert.ToDateTime parses with the current culture. A string
                                ' it cannot parse throws a FormatException before anything is
                                ' sent, and the Catch then logs and skips this payment.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                                ' The space before the equals sign is valid SQL. With TimeCreated
                                ' present, the text now reads "UPDATE receivepayment Set
                                ' TimeCreated =:TimeCreated", and every later entry adds its own
                                ' separating comma.
                                sSQLcmd_update = sSQLcmd_update + "TimeCreated =:TimeCreated"
                            End If

                            ' A field that is empty or Nothing is left out of the SET list, so
                            ' the column keeps whatever the existing row already holds. An
                            ' update never clears a column to empty.
                            If dr.TimeModified <> "" Then
                                ' If TimeCreated was empty, this is the first entry and the text
                                ' reads "UPDATE receivepayment Set ,TimeModified=:TimeModified".
                                ' It stays that way until the Replace after the last field removes
                                ' the comma.
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                                sSQLcmd_update = sSQLcmd_update + ",TimeModified=:TimeModified"
                            End If

                            If dr.EditSequence <> "" Then
                                ' EditSequence and the other text fields are bound as the .NET
                                ' strings they are. OracleParameter takes its type from the value
                                ' given, so no conversion happens on this side.
                                .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                                sSQLcmd_update = sSQLcmd_update + ",EditSequence=:EditSequence"
                            End If

                            If dr.TxnNumber <> "" Then
                                ' TxnNumber is passed as a string and is not parsed. A non-numeric
                                ' value reaches the database unchanged, and any conversion to the
                                ' column's type happens there.
                                .Parameters.Add(New OracleParameter("TxnNumber", dr.TxnNumber))
                                sSQLcmd_update = sSQLcmd_update + ",TxnNumber=:TxnNumber"
                            End If

                            If dr.CustomerRef_ListID <> "" Then
                                ' The ListID and the FullName are tested and written separately. A
                                ' payment that carries only the customer ListID updates that
                                ' column and leaves the stored FullName as it was, so the two
                                ' stored halves can come from different writes.
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", dr.CustomerRef_ListID))
                                sSQLcmd_update = sSQLcmd_update + ",CustomerRef_ListID=:CustomerRef_ListID"
                            End If

                            If dr.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", dr.CustomerRef_FullName))
                                sSQLcmd_update = sSQLcmd_update + ",CustomerRef_FullName=:CustomerRef_FullName"
                            End If

                            If dr.ARAccountRef_ListID <> "" Then
                                ' The receivable-account pair follows the same rule: each half is
                                ' set only when it is non-empty, on its own.
                                .Parameters.Add(New OracleParameter("ARAccountRef_ListID", dr.ARAccountRef_ListID))
                                sSQLcmd_update = sSQLcmd_update + ",ARAccountRef_ListID=:ARAccountRef_ListID"
                            End If

                            If dr.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_FullName", dr.ARAccountRef_FullName))
                                sSQLcmd_update = sSQLcmd_update + ",ARAccountRef_FullName=:ARAccountRef_FullName"
                            End If

                            If dr.TxnDate <> "" Then
                                ' A TxnDate that holds only a date parses to that day at midnight,
                                ' so the bound DateTime has a zero time part.
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                                sSQLcmd_update = sSQLcmd_update + ",TxnDate=:TxnDate"
                            End If

                            If dr.RefNumber <> "" Then
                                ' RefNumber is never converted, so a value with leading zeros
                                ' keeps them exactly as received.
                                .Parameters.Add(New OracleParameter("RefNumber", dr.RefNumber))
                                sSQLcmd_update = sSQLcmd_update + ",RefNumber=:RefNumber"
                            End If

                            If dr.TotalAmount <> "" Then
                                ' Convert.ToDecimal also parses with the current culture. A
                                ' bad amount throws before the UPDATE runs, and the whole
                                ' payment is skipped rather than written without that column.
                                .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(dr.TotalAmount)))
                                sSQLcmd_update = sSQLcmd_update + ",TotalAmount=:TotalAmount"
                            End If

                            If dr.CurrencyRef_ListID <> "" Then
                                ' The currency pair also follows the ListID/FullName rule. Nothing
                                ' in this method checks that it agrees with the amounts being
                                ' written.
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", dr.CurrencyRef_ListID))
                                sSQLcmd_update = sSQLcmd_update + ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If

                            If dr.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", dr.CurrencyRef_FullName))
                                sSQLcmd_update = sSQLcmd_update + ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If

                            If dr.ExchangeRate <> "" Then
                                ' ExchangeRate is parsed straight from the string to Decimal, so
                                ' the value bound is the parsed decimal, with no rounding through
                                ' a floating-point type.
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(dr.ExchangeRate)))
                                sSQLcmd_update = sSQLcmd_update + ",ExchangeRate=:ExchangeRate"
                            End If

                            If dr.TotalAmountInHomeCurrency <> "" Then
                                ' TotalAmountInHomeCurrency is written as given and is not
                                ' computed from TotalAmount and ExchangeRate. Each of the three
                                ' can be set or left unchanged independently of the others.
                                .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency)))
                                sSQLcmd_update = sSQLcmd_update + ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                            End If

                            If dr.PaymentMethodRef_ListID <> "" Then
                                ' The payment-method pair uses the same per-half rule as the other
                                ' reference pairs.
                                .Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID))
                                sSQLcmd_update = sSQLcmd_update + ",PaymentMethodRef_ListID=:PaymentMethodRef_ListID"
                            End If

                            If dr.PaymentMethodRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName))
                                sSQLcmd_update = sSQLcmd_update + ",PaymentMethodRef_FullName=:PaymentMethodRef_FullName"
                            End If

                            If dr.Memo <> "" Then
                                ' Memo, like every text field, is bound through a parameter.
                                ' Quotes or colons inside it are sent as data and never become
                                ' part of the statement text.
                                .Parameters.Add(New OracleParameter("Memo", dr.Memo))
                                sSQLcmd_update = sSQLcmd_update + ",Memo=:Memo"
                            End If

                            If dr.DepositToAccountRef_ListID <> "" Then
                                ' The deposit-account pair is tested half by half, the same as the
                                ' customer and receivable-account pairs.
                                .Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", dr.DepositToAccountRef_ListID))
                                sSQLcmd_update = sSQLcmd_update + ",DepositToAccountRef_ListID=:DepositToAccountRef_ListID"
                            End If

                            If dr.DepositToAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", dr.DepositToAccountRef_FullName))
                                sSQLcmd_update = sSQLcmd_update + ",DepositToAccountRef_FullName=:DepositToAccountRef_FullName"
                            End If

                            If dr.UnusedPayment <> "" Then
                                ' An unused amount of zero arrives as a non-empty string such as
                                ' "0", so zero is written. Only an empty string leaves the stored
                                ' column alone.
                                .Parameters.Add(New OracleParameter("UnusedPayment", Convert.ToDecimal(dr.UnusedPayment)))
                                sSQLcmd_update = sSQLcmd_update + ",UnusedPayment=:UnusedPayment"
                            End If

                            If dr.UnusedCredits <> "" Then
                                .Parameters.Add(New OracleParameter("UnusedCredits", Convert.ToDecimal(dr.UnusedCredits)))
                                sSQLcmd_update = sSQLcmd_update + ",UnusedCredits=:UnusedCredits"
                            End If

                            If dr.CCTII_CreditCardNumber <> "" Then
                                ' Every CCTII_ field is bound as a string exactly as received.
                                ' None of them is parsed or checked in this method.
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_CreditCardNumber=:CCTII_CreditCardNumber"
                            End If

                            If dr.CCTII_ExpirationMonth <> "" Then
                                ' Expiration month and year stay strings, so a value such as "07"
                                ' keeps its leading zero.
                                .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", dr.CCTII_ExpirationMonth))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_ExpirationMonth=:CCTII_ExpirationMonth"
                            End If

                            If dr.CCTII_ExpirationYear <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", dr.CCTII_ExpirationYear))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_ExpirationYear=:CCTII_ExpirationYear"
                            End If

                            If dr.CCTII_NameOnCard <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_NameOnCard", dr.CCTII_NameOnCard))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_NameOnCard=:CCTII_NameOnCard"
                            End If

                            If dr.CCTII_CreditCardAddress <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_CreditCardAddress=:CCTII_CreditCardAddress"
                            End If

                            If dr.CCTII_CreditCardPostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_CreditCardPostalCode=:CCTII_CreditCardPostalCode"
                            End If

                            If dr.CCTII_CommercialCardCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_CommercialCardCode=:CCTII_CommercialCardCode"
                            End If

                            If dr.CCTII_TransactionMode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_TransactionMode", dr.CCTII_TransactionMode))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_TransactionMode=:CCTII_TransactionMode"
                            End If

                            If dr.CCTII_CreditCardTxnType <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType))
                                sSQLcmd_update = sSQLcmd_update + ",CCTII_CreditCardTxnType=:CCTII_CreditCardTxnType"
                            End If

                            If dr.CCTRI_ResultCode <> "" Then
                                ' Of the CCTRI_ fields, only CCTRI_TxnAuthorizationTime is
                                ' converted, to a DateTime. The rest, including
                                ' CCTRI_TxnAuthorizationStamp, are sent as strings.
                                .Parameters.Add(New OracleParameter("CCTRI_ResultCode", dr.CCTRI_ResultCode))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_ResultCode=:CCTRI_ResultCode"
                            End If

                            If dr.CCTRI_ResultMessage <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", dr.CCTRI_ResultMessage))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_ResultMessage=:CCTRI_ResultMessage"
                            End If

                            If dr.CCTRI_CreditCardTransID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_CreditCardTransID=:CCTRI_CreditCardTransID"
                            End If

                            If dr.CCTRI_MerchantAccountNumber <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_MerchantAccountNumber=:CCTRI_MerchantAccountNumber"
                            End If

                            If dr.CCTRI_AuthorizationCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_AuthorizationCode=:CCTRI_AuthorizationCode"
                            End If

                            If dr.CCTRI_AVSStreet <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", dr.CCTRI_AVSStreet))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_AVSStreet=:CCTRI_AVSStreet"
                            End If

                            If dr.CCTRI_AVSZip <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AVSZip", dr.CCTRI_AVSZip))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_AVSZip=:CCTRI_AVSZip"
                            End If

                            If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_CardSecurityCodeMatch=:CCTRI_CardSecurityCodeMatch"
                            End If

                            If dr.CCTRI_ReconBatchID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_ReconBatchID=:CCTRI_ReconBatchID"
                            End If

                            If dr.CCTRI_PaymentGroupingCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", dr.CCTRI_PaymentGroupingCode))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_PaymentGroupingCode=:CCTRI_PaymentGroupingCode"
                            End If

                            If dr.CCTRI_PaymentStatus <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_PaymentStatus=:CCTRI_PaymentStatus"
                            End If

                            If dr.CCTRI_TxnAuthorizationTime <> "" Then
                                ' A parse failure this far down the field list still throws before
                                ' anything runs, because ExecuteNonQuery is reached only after
                                ' every field has been converted and added.
                                .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime)))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_TxnAuthorizationTime=:CCTRI_TxnAuthorizationTime"
                            End If

                            If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", dr.CCTRI_TxnAuthorizationStamp))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_TxnAuthorizationStamp=:CCTRI_TxnAuthorizationStamp"
                            End If

                            If dr.CCTRI_ClientTransID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", dr.CCTRI_ClientTransID))
                                sSQLcmd_update = sSQLcmd_update + ",CCTRI_ClientTransID=:CCTRI_ClientTransID"
                            End If

                            If dr.ExternalGUID <> "" Then
                                ' ExternalGUID is bound as the received string and is not parsed
                                ' into a Guid, so its format is not checked here.
                                .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                                sSQLcmd_update = sSQLcmd_update + ",ExternalGUID=:ExternalGUID"
                            End If

                            ' Unlike the insert, the update sets custom fields only when they
                            ' have a value, so an emptied custom field keeps its old value in
                            ' an existing row.
                            If dr.CustomField1 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", dr.CustomField1))
                                ' The fifteen custom-field blocks differ only in their number. A
                                ' new custom field needs a block here, above the UserData block
                                ' and the WHERE, and a matching block in the insert path. In each
                                ' path, its Add and its text must stay together.
                                sSQLcmd_update = sSQLcmd_update + ",CustomField1=:CustomField1"
                            End If

                            If dr.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", dr.CustomField2))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField2=:CustomField2"
                            End If

                            If dr.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", dr.CustomField3))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField3=:CustomField3"
                            End If

                            If dr.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", dr.CustomField4))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField4=:CustomField4"
                            End If

                            If dr.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", dr.CustomField5))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField5=:CustomField5"
                            End If

                            If dr.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", dr.CustomField6))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField6=:CustomField6"
                            End If

                            If dr.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", dr.CustomField7))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField7=:CustomField7"
                            End If

                            If dr.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", dr.CustomField8))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField8=:CustomField8"
                            End If

                            If dr.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", dr.CustomField9))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField9=:CustomField9"
                            End If

                            If dr.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", dr.CustomField10))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField10=:CustomField10"
                            End If

                            If dr.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", dr.CustomField11))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField11=:CustomField11"
                            End If

                            If dr.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", dr.CustomField12))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField12=:CustomField12"
                            End If

                            If dr.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", dr.CustomField13))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField13=:CustomField13"
                            End If

                            If dr.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", dr.CustomField14))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField14=:CustomField14"
                            End If

                            If dr.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", dr.CustomField15))
                                sSQLcmd_update = sSQLcmd_update + ",CustomField15=:CustomField15"
                            End If

                            ' UserData is written only when present. An existing row's
                            ' UserData is kept when the incoming value is empty.
                            If dr.UserData <> "" Then
                                .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                                sSQLcmd_update = sSQLcmd_update + ",UserData=:UserData"
                            End If

                            ' The search text must match the prefix used to start the UPDATE
                            ' exactly, including the casing of "Set" and the trailing space. If
                            ' either changes, the stray comma stays and the database rejects the
                            ' statement. When TimeCreated was present, the text is not found and
                            ' the string is unchanged.
                            sSQLcmd_update = sSQLcmd_update.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")
                            ' The WHERE clause and its parameter are appended last, after
                            ' every SET entry, so the TxnID parameter is also the last one
                            ' bound. Any column added to the update must go above this block.
                            If dr.TxnID <> "" Then
                                ' Bound last so that its position matches the placeholder at the
                                ' end of the text. The value is the same TxnID that the COUNT
                                ' query matched.
                                .Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                                sSQLcmd_update = sSQLcmd_update + " WHERE TxnID=:TxnID"
                            End If

                            ' The connection and text are set only after all parameters are
                            ' added. The command was created without either, so nothing can
                            ' run before this point.
                            .Connection = oConnOracle
                            ' Text tells the provider to run CommandText as a SQL statement rather
                            ' than treat it as a stored-procedure name.
                            .CommandType = CommandType.Text
                            .CommandText = sSQLcmd_update
                        End With

                        ' A statement that matches no row still succeeds here. Only database
                        ' errors reach the Catch.
                        commandOracle.ExecuteNonQuery()
                        ' Reached only when ExecuteNonQuery returns. If it throws, this Dispose is
                        ' skipped and the Catch disposes the command instead.
                        commandOracle.Dispose()
                        ' This counts UPDATE statements executed, not rows changed.
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        '------------------------------------------------------------------------
                        'insert the table
                        sSQLcmdCol = ""
                        ' Both lists are emptied for each payment. Without this, the previous
                        ' payment's columns would stay at the front of this one's lists, while the
                        ' parameter collection held only this payment's values.
                        sSQLcmdValues = ""

                        ' Insert path. Column names and placeholders are built in two parallel
                        ' strings that must stay in the same order as the parameters. For a
                        ' payment with only TxnID, TimeCreated and TotalAmount filled, the
                        ' columns are TxnID, TimeCreated, TotalAmount, then CustomField1 to
                        ' CustomField15. That gives 18 placeholders and 18 parameters.
                        sSQLcmd_update = "INSERT INTO receivepayment ( "
                        ' A new command is created for every insert, so no parameter from the
                        ' existence check or from an earlier payment carries over.
                        commandOracle = New OracleCommand
                        With commandOracle
                            .Parameters.Clear()
                            ' TxnID is the only column appended without a leading comma, so it
                            ' must stay first in both strings.
                            If dr.TxnID <> "" Then
                                ' The key inserted here is the same TxnID that the existence check
                                ' found no row for, when that check ran.
                                .Parameters.Add(New OracleParameter("TxnID", dr.TxnID))
                                sSQLcmdCol = sSQLcmdCol + "TxnID"
                                sSQLcmdValues = sSQLcmdValues + ":TxnID"
                            End If

                            ' Empty or Nothing fields are left out of the INSERT, so those
                            ' columns get whatever the table defines for a missing value.
                            If dr.TimeCreated <> "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(dr.TimeCreated)))
                                ' Trace: with TxnID and TimeCreated present, the lists now read
                                ' "TxnID,TimeCreated" and ":TxnID,:TimeCreated", and the
                                ' collection holds TxnID and then TimeCreated.
                                sSQLcmdCol = sSQLcmdCol + ",TimeCreated"
                                sSQLcmdValues = sSQLcmdValues + ",:TimeCreated"
                            End If

                            If dr.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(dr.TimeModified)))
                                sSQLcmdCol = sSQLcmdCol + ",TimeModified"
                                sSQLcmdValues = sSQLcmdValues + ",:TimeModified"
                            End If

                            If dr.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", dr.EditSequence))
                                sSQLcmdCol = sSQLcmdCol + ",EditSequence"
                                sSQLcmdValues = sSQLcmdValues + ",:EditSequence"
                            End If

                            If dr.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", dr.TxnNumber))
                                sSQLcmdCol = sSQLcmdCol + ",TxnNumber"
                                sSQLcmdValues = sSQLcmdValues + ",:TxnNumber"
                            End If

                            If dr.CustomerRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", dr.CustomerRef_ListID))
                                sSQLcmdCol = sSQLcmdCol + ",CustomerRef_ListID"
                                sSQLcmdValues = sSQLcmdValues + ",:CustomerRef_ListID"
                            End If

                            If dr.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", dr.CustomerRef_FullName))
                                sSQLcmdCol = sSQLcmdCol + ",CustomerRef_FullName"
                                sSQLcmdValues = sSQLcmdValues + ",:CustomerRef_FullName"
                            End If

                            If dr.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_ListID", dr.ARAccountRef_ListID))
                                sSQLcmdCol = sSQLcmdCol + ",ARAccountRef_ListID"
                                sSQLcmdValues = sSQLcmdValues + ",:ARAccountRef_ListID"
                            End If

                            If dr.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_FullName", dr.ARAccountRef_FullName))
                                sSQLcmdCol = sSQLcmdCol + ",ARAccountRef_FullName"
                                sSQLcmdValues = sSQLcmdValues + ",:ARAccountRef_FullName"
                            End If

                            If dr.TxnDate <> "" Then
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(dr.TxnDate)))
                                sSQLcmdCol = sSQLcmdCol + ",TxnDate"
                                sSQLcmdValues = sSQLcmdValues + ",:TxnDate"
                            End If

                            If dr.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", dr.RefNumber))
                                sSQLcmdCol = sSQLcmdCol + ",RefNumber"
                                sSQLcmdValues = sSQLcmdValues + ",:RefNumber"
                            End If

                            If dr.TotalAmount <> "" Then
                                ' Under a culture that uses a period as the decimal separator, a
                                ' TotalAmount of "125.50" becomes the Decimal 125.50, and the
                                ' lists gain ",TotalAmount" and ",:TotalAmount".
                                .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(dr.TotalAmount)))
                                sSQLcmdCol = sSQLcmdCol + ",TotalAmount"
                                sSQLcmdValues = sSQLcmdValues + ",:TotalAmount"
                            End If

                            If dr.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", dr.CurrencyRef_ListID))
                                sSQLcmdCol = sSQLcmdCol + ",CurrencyRef_ListID"
                                sSQLcmdValues = sSQLcmdValues + ",:CurrencyRef_ListID"
                            End If

                            If dr.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", dr.CurrencyRef_FullName))
                                sSQLcmdCol = sSQLcmdCol + ",CurrencyRef_FullName"
                                sSQLcmdValues = sSQLcmdValues + ",:CurrencyRef_FullName"
                            End If

                            If dr.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(dr.ExchangeRate)))
                                sSQLcmdCol = sSQLcmdCol + ",ExchangeRate"
                                sSQLcmdValues = sSQLcmdValues + ",:ExchangeRate"
                            End If

                            If dr.TotalAmountInHomeCurrency <> "" Then
                                .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency)))
                                sSQLcmdCol = sSQLcmdCol + ",TotalAmountInHomeCurrency"
                                sSQLcmdValues = sSQLcmdValues + ",:TotalAmountInHomeCurrency"
                            End If

                            If dr.PaymentMethodRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID))
                                sSQLcmdCol = sSQLcmdCol + ",PaymentMethodRef_ListID"
                                sSQLcmdValues = sSQLcmdValues + ",:PaymentMethodRef_ListID"
                            End If

                            If dr.PaymentMethodRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName))
                                sSQLcmdCol = sSQLcmdCol + ",PaymentMethodRef_FullName"
                                sSQLcmdValues = sSQLcmdValues + ",:PaymentMethodRef_FullName"
                            End If

                            If dr.Memo <> "" Then
                                .Parameters.Add(New OracleParameter("Memo", dr.Memo))
                                sSQLcmdCol = sSQLcmdCol + ",Memo"
                                sSQLcmdValues = sSQLcmdValues + ",:Memo"
                            End If

                            If dr.DepositToAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("DepositToAccountRef_ListID", dr.DepositToAccountRef_ListID))
                                sSQLcmdCol = sSQLcmdCol + ",DepositToAccountRef_ListID"
                                sSQLcmdValues = sSQLcmdValues + ",:DepositToAccountRef_ListID"
                            End If

                            If dr.DepositToAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("DepositToAccountRef_FullName", dr.DepositToAccountRef_FullName))
                                sSQLcmdCol = sSQLcmdCol + ",DepositToAccountRef_FullName"
                                sSQLcmdValues = sSQLcmdValues + ",:DepositToAccountRef_FullName"
                            End If

                            If dr.UnusedPayment <> "" Then
                                ' Zero and empty are treated differently here too: "0" is inserted
                                ' as 0, while an empty string drops the column from the statement.
                                .Parameters.Add(New OracleParameter("UnusedPayment", Convert.ToDecimal(dr.UnusedPayment)))
                                sSQLcmdCol = sSQLcmdCol + ",UnusedPayment"
                                sSQLcmdValues = sSQLcmdValues + ",:UnusedPayment"
                            End If

                            If dr.UnusedCredits <> "" Then
                                .Parameters.Add(New OracleParameter("UnusedCredits", Convert.ToDecimal(dr.UnusedCredits)))
                                sSQLcmdCol = sSQLcmdCol + ",UnusedCredits"
                                sSQLcmdValues = sSQLcmdValues + ",:UnusedCredits"
                            End If

                            If dr.CCTII_CreditCardNumber <> "" Then
                                ' The card fields go in as strings exactly as received, the same
                                ' as in the update path.
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_CreditCardNumber"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_CreditCardNumber"
                            End If

                            If dr.CCTII_ExpirationMonth <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_ExpirationMonth", dr.CCTII_ExpirationMonth))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_ExpirationMonth"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_ExpirationMonth"
                            End If

                            If dr.CCTII_ExpirationYear <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_ExpirationYear", dr.CCTII_ExpirationYear))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_ExpirationYear"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_ExpirationYear"
                            End If

                            If dr.CCTII_NameOnCard <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_NameOnCard", dr.CCTII_NameOnCard))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_NameOnCard"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_NameOnCard"
                            End If

                            If dr.CCTII_CreditCardAddress <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_CreditCardAddress"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_CreditCardAddress"
                            End If

                            If dr.CCTII_CreditCardPostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_CreditCardPostalCode"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_CreditCardPostalCode"
                            End If

                            If dr.CCTII_CommercialCardCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_CommercialCardCode"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_CommercialCardCode"
                            End If

                            If dr.CCTII_TransactionMode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_TransactionMode", dr.CCTII_TransactionMode))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_TransactionMode"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_TransactionMode"
                            End If

                            If dr.CCTII_CreditCardTxnType <> "" Then
                                .Parameters.Add(New OracleParameter("CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType))
                                sSQLcmdCol = sSQLcmdCol + ",CCTII_CreditCardTxnType"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTII_CreditCardTxnType"
                            End If

                            If dr.CCTRI_ResultCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ResultCode", dr.CCTRI_ResultCode))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_ResultCode"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_ResultCode"
                            End If

                            If dr.CCTRI_ResultMessage <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ResultMessage", dr.CCTRI_ResultMessage))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_ResultMessage"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_ResultMessage"
                            End If

                            If dr.CCTRI_CreditCardTransID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_CreditCardTransID"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_CreditCardTransID"
                            End If

                            If dr.CCTRI_MerchantAccountNumber <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_MerchantAccountNumber"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_MerchantAccountNumber"
                            End If

                            If dr.CCTRI_AuthorizationCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_AuthorizationCode"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_AuthorizationCode"
                            End If

                            If dr.CCTRI_AVSStreet <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AVSStreet", dr.CCTRI_AVSStreet))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_AVSStreet"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_AVSStreet"
                            End If

                            If dr.CCTRI_AVSZip <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_AVSZip", dr.CCTRI_AVSZip))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_AVSZip"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_AVSZip"
                            End If

                            If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_CardSecurityCodeMatch"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_CardSecurityCodeMatch"
                            End If

                            If dr.CCTRI_ReconBatchID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_ReconBatchID"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_ReconBatchID"
                            End If

                            If dr.CCTRI_PaymentGroupingCode <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_PaymentGroupingCode", dr.CCTRI_PaymentGroupingCode))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_PaymentGroupingCode"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_PaymentGroupingCode"
                            End If

                            If dr.CCTRI_PaymentStatus <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_PaymentStatus"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_PaymentStatus"
                            End If

                            If dr.CCTRI_TxnAuthorizationTime <> "" Then
                                ' As in the update path, the authorization time is the only
                                ' card-result field parsed to a DateTime.
                                .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime)))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_TxnAuthorizationTime"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_TxnAuthorizationTime"
                            End If

                            If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_TxnAuthorizationStamp", dr.CCTRI_TxnAuthorizationStamp))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_TxnAuthorizationStamp"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_TxnAuthorizationStamp"
                            End If

                            If dr.CCTRI_ClientTransID <> "" Then
                                .Parameters.Add(New OracleParameter("CCTRI_ClientTransID", dr.CCTRI_ClientTransID))
                                sSQLcmdCol = sSQLcmdCol + ",CCTRI_ClientTransID"
                                sSQLcmdValues = sSQLcmdValues + ",:CCTRI_ClientTransID"
                            End If

                            If dr.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", dr.ExternalGUID))
                                sSQLcmdCol = sSQLcmdCol + ",ExternalGUID"
                                sSQLcmdValues = sSQLcmdValues + ",:ExternalGUID"
                            End If

                            ' All fifteen custom fields are always listed in the INSERT. An
                            ' empty one is bound to DBNull rather than being left out, which
                            ' is why the column and placeholder lines sit outside the If.
                            If dr.CustomField1 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField1", dr.CustomField1))
                            Else
                                ' Convert.DBNull is DBNull.Value, which the provider sends as SQL
                                ' NULL. An empty custom field is therefore stored as NULL even if
                                ' the column has a default of its own.
                                .Parameters.Add(New OracleParameter("CustomField1", Convert.DBNull))
                            End If
                            ' Trace: for a payment with only TxnID filled, the lists read
                            ' "TxnID,CustomField1" and ":TxnID,:CustomField1" at this point, and
                            ' the collection holds two parameters.
                            sSQLcmdCol = sSQLcmdCol + ",CustomField1"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField1"

                            If dr.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", dr.CustomField2))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField2", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField2"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField2"

                            If dr.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", dr.CustomField3))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField3", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField3"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField3"

                            If dr.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", dr.CustomField4))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField4", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField4"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField4"

                            If dr.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", dr.CustomField5))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField5", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField5"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField5"

                            If dr.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", dr.CustomField6))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField6", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField6"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField6"

                            If dr.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", dr.CustomField7))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField7", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField7"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField7"

                            If dr.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", dr.CustomField8))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField8", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField8"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField8"

                            If dr.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", dr.CustomField9))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField9", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField9"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField9"

                            If dr.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", dr.CustomField10))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField10", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField10"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField10"

                            If dr.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", dr.CustomField11))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField11", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField11"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField11"

                            If dr.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", dr.CustomField12))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField12", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField12"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField12"

                            If dr.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", dr.CustomField13))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField13", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField13"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField13"

                            If dr.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", dr.CustomField14))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField14", Convert.DBNull))
                            End If
                            sSQLcmdCol = sSQLcmdCol + ",CustomField14"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField14"

                            If dr.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", dr.CustomField15))
                            Else
                                .Parameters.Add(New OracleParameter("CustomField15", Convert.DBNull))
                            End If
                            ' After CustomField15, the insert has the fifteen custom columns plus
                            ' one column for each non-empty field tested above.
                            sSQLcmdCol = sSQLcmdCol + ",CustomField15"
                            sSQLcmdValues = sSQLcmdValues + ",:CustomField15"

                            ' UserData, unlike the custom fields, is listed only when it has a
                            ' value.
                            If dr.UserData <> "" Then
                                ' When UserData is empty, its column is left out, so the inserted
                                ' row gets whatever the table gives a column that is not listed.
                                .Parameters.Add(New OracleParameter("UserData", dr.UserData))
                                sSQLcmdCol = sSQLcmdCol + ",UserData"
                                sSQLcmdValues = sSQLcmdValues + ",:UserData"
                            End If

                            ' Joins the two parallel lists. The number of columns,
                            ' placeholders and parameters is the same only because each block
                            ' adds to all three together.
                            sSQLcmd_update = sSQLcmd_update + sSQLcmdCol + " ) VALUES ( " + sSQLcmdValues + " )"

                            ' The connection and text are attached only now, once the column list,
                            ' the placeholder list and the parameter count are final.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = sSQLcmd_update
                        End With
                        ' Runs the INSERT on the shared connection. An exception here goes to the
                        ' Catch, which logs the full INSERT text built above.
                        commandOracle.ExecuteNonQuery()
                        commandOracle.Dispose()
                        ' Counted only after ExecuteNonQuery returns. A payment that throws is
                        ' not counted as added or updated.
                        gRowsAdded = gRowsAdded + 1
                    End If

                    'update the progress bar
                    RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                    ' Added only after this payment's parent row was written. Payments that
                    ' failed or were never reached because of cancelling add nothing to the
                    ' child-row total.
                    AppliedToTxnRetCount = AppliedToTxnRetCount + dr.appliedToTxnRetList.Count

                End If


            Catch ex As Exception
                ' The logged SQL is the parameterised text only. No parameter values appear in
                ' it.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dr.TxnID & ". " & sSQLcmd_update & " " & ex.Message, gMyName, False)
                'capture the appropriate info for our dashboard
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                ' If the failure came before a new command was created in this iteration,
                ' commandOracle still points to a command that an earlier step already disposed,
                ' and this disposes it again.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
            End Try

        Next

        ' Child rows are handled in a separate pass that starts only after every payment's
        ' parent row has been attempted. This pass also runs for payments whose parent write
        ' failed above.
        If gSupportSubTablesPopulate = True Then
            'loop through collection for Oracle db table
            For Each dr As ReceivePayment In _receivePaymentList
                ' A payment with no applied-to rows is skipped entirely, so nothing is deleted
                ' for it and any child rows it already has stay in place.
                If dr.appliedToTxnRetList.Count() > 0 Then
                    ' Each payment's child work has its own Try, so a failure for one payment does
                    ' not prevent the next payment's delete and inserts.
                    Try

                        ' Cancelling here leaves earlier payments with their child rows
                        ' replaced and later ones untouched. Otherwise this payment's child
                        ' rows are deleted by its TxnID before any new ones are inserted.
                        If gCancel = True Then
                            'stop processing
                            RaiseEvent CancelEvent()
                            ' Leaves the method from inside the second loop. After CancelEvent,
                            ' nothing else runs, including the closing ChildTableEvent.
                            Exit Sub
                        Else
                            '---------------------------------------------------
                            'delete all child rows associated with this parent
                            DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)

                            ' Paired with the ChildTableEvent with an empty name after the loop.
                            ' If a child insert throws, that closing event is skipped for this
                            ' payment.
                            RaiseEvent ChildTableEvent("AppliedToTxnRet")
                            ' Raised once per payment that has child rows, not once per child row.
                            RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                            ' Counts this payment's child rows from 1. It is reported against
                            ' the first-pass total in the progress event.
                            Dim counter As Long = 0
                            ' Child rows are inserted in list order, one statement per row, each
                            ' with its own command.
                            For Each appliedToTxn As AppliedToTxnRet In dr.appliedToTxnRetList
                                ' Incremented before the event, so the first value reported is 1.
                                ' Example: payments A and B have 2 and 3 child rows and both
                                ' parents were written, so the total is 5. A reports (1,5) and
                                ' (2,5), then B reports (1,5), (2,5) and (3,5), because the
                                ' counter restarts for each payment.
                                counter = counter + 1
                                RaiseEvent ChildRecordEvent(counter, AppliedToTxnRetCount)
                                ' Cleared for every child row so that each INSERT lists only its
                                ' own columns.
                                sSQLcmdCol = ""
                                sSQLcmdValues = ""

                                ' Same pattern as the parent insert: every parameter is added
                                ' together with its column and its placeholder, so positional
                                ' binding lines up.
                                sSQLcmd_update = "INSERT INTO appliedtotxnret ( "
                                ' A fresh command per child row, so no parameters from the
                                ' previous row are carried into this one.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()

                                    ' TxnID here belongs to the applied-to transaction. It is
                                    ' the only child column appended without a leading comma
                                    ' and must stay first.
                                    If appliedToTxn.TxnID <> "" Then
                                        ' Taken from the child object, so it holds the applied-to
                                        ' transaction's key, not the payment's TxnID used by the
                                        ' delete above.
                                        .Parameters.Add(New OracleParameter("TxnID", appliedToTxn.TxnID))
                                        sSQLcmdCol = sSQLcmdCol + "TxnID"
                                        sSQLcmdValues = sSQLcmdValues + ":TxnID"
                                    End If

                                    If appliedToTxn.TxnType <> "" Then
                                        ' TxnType is a string and is sent unchanged.
                                        .Parameters.Add(New OracleParameter("TxnType", appliedToTxn.TxnType))
                                        sSQLcmdCol = sSQLcmdCol + ",TxnType"
                                        sSQLcmdValues = sSQLcmdValues + ",:TxnType"
                                    End If

                                    ' A bad date or amount in a child row throws before that
                                    ' row is sent. The Catch then ends this payment's
                                    ' remaining child rows, and the loop moves to the next
                                    ' payment.
                                    If appliedToTxn.TxnDate <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(appliedToTxn.TxnDate)))
                                        sSQLcmdCol = sSQLcmdCol + ",TxnDate"
                                        sSQLcmdValues = sSQLcmdValues + ",:TxnDate"
                                    End If

                                    If appliedToTxn.RefNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("RefNumber", appliedToTxn.RefNumber))
                                        sSQLcmdCol = sSQLcmdCol + ",RefNumber"
                                        sSQLcmdValues = sSQLcmdValues + ",:RefNumber"
                                    End If

                                    If appliedToTxn.BalanceRemaining <> "" Then
                                        ' BalanceRemaining and the other child amounts are parsed
                                        ' to Decimal, each only when non-empty. An empty amount
                                        ' leaves that column out of the insert.
                                        .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(appliedToTxn.BalanceRemaining)))
                                        sSQLcmdCol = sSQLcmdCol + ",BalanceRemaining"
                                        sSQLcmdValues = sSQLcmdValues + ",:BalanceRemaining"
                                    End If

                                    If appliedToTxn.CreditRemaining <> "" Then
                                        .Parameters.Add(New OracleParameter("CreditRemaining", Convert.ToDecimal(appliedToTxn.CreditRemaining)))
                                        sSQLcmdCol = sSQLcmdCol + ",CreditRemaining"
                                        sSQLcmdValues = sSQLcmdValues + ",:CreditRemaining"
                                    End If

                                    If appliedToTxn.CreditRemainingInHomeCurrency <> "" Then
                                        .Parameters.Add(New OracleParameter("CreditRemainingInHomeCurrency", Convert.ToDecimal(appliedToTxn.CreditRemainingInHomeCurrency)))
                                        sSQLcmdCol = sSQLcmdCol + ",CreditRemainingInHomeCurrency"
                                        sSQLcmdValues = sSQLcmdValues + ",:CreditRemainingInHomeCurrency"
                                    End If

                                    If appliedToTxn.RefundAmountInHomeCurrency <> "" Then
                                        .Parameters.Add(New OracleParameter("RefundAmountInHomeCurrency", Convert.ToDecimal(appliedToTxn.RefundAmountInHomeCurrency)))
                                        sSQLcmdCol = sSQLcmdCol + ",RefundAmountInHomeCurrency"
                                        sSQLcmdValues = sSQLcmdValues + ",:RefundAmountInHomeCurrency"
                                    End If

                                    If appliedToTxn.Amount <> "" Then
                                        ' Amount follows the same rule. "0" is inserted as zero,
                                        ' and an empty string omits the column.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(appliedToTxn.Amount)))
                                        sSQLcmdCol = sSQLcmdCol + ",Amount"
                                        sSQLcmdValues = sSQLcmdValues + ",:Amount"
                                    End If

                                    If appliedToTxn.DiscountAmount <> "" Then
                                        .Parameters.Add(New OracleParameter("DiscountAmount", Convert.ToDecimal(appliedToTxn.DiscountAmount)))
                                        sSQLcmdCol = sSQLcmdCol + ",DiscountAmount"
                                        sSQLcmdValues = sSQLcmdValues + ",:DiscountAmount"
                                    End If

                                    If appliedToTxn.DiscountAccountRef_ListID <> "" Then
                                        ' The discount-account and discount-class pairs are tested
                                        ' half by half, so a child can carry a ListID without its
                                        ' FullName.
                                        .Parameters.Add(New OracleParameter("DiscountAccountRef_ListID", appliedToTxn.DiscountAccountRef_ListID))
                                        sSQLcmdCol = sSQLcmdCol + ",DiscountAccountRef_ListID"
                                        sSQLcmdValues = sSQLcmdValues + ",:DiscountAccountRef_ListID"
                                    End If

                                    If appliedToTxn.DiscountAccountRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("DiscountAccountRef_FullName", appliedToTxn.DiscountAccountRef_FullName))
                                        sSQLcmdCol = sSQLcmdCol + ",DiscountAccountRef_FullName"
                                        sSQLcmdValues = sSQLcmdValues + ",:DiscountAccountRef_FullName"
                                    End If

                                    If appliedToTxn.DiscountClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("DiscountClassRef_ListID", appliedToTxn.DiscountClassRef_ListID))
                                        sSQLcmdCol = sSQLcmdCol + ",DiscountClassRef_ListID"
                                        sSQLcmdValues = sSQLcmdValues + ",:DiscountClassRef_ListID"
                                    End If

                                    If appliedToTxn.DiscountClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("DiscountClassRef_FullName", appliedToTxn.DiscountClassRef_FullName))
                                        sSQLcmdCol = sSQLcmdCol + ",DiscountClassRef_FullName"
                                        sSQLcmdValues = sSQLcmdValues + ",:DiscountClassRef_FullName"
                                    End If

                                    ' The parent key comes from the child object itself, not
                                    ' from dr.TxnID, which is the value the delete above used.
                                    If appliedToTxn.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", appliedToTxn.PARENT_IDKEY))
                                        sSQLcmdCol = sSQLcmdCol + ",PARENT_IDKEY"
                                        sSQLcmdValues = sSQLcmdValues + ",:PARENT_IDKEY"
                                    End If

                                    ' SeqNum is numeric, so -1 rather than "" marks it absent.
                                    ' With -1 the column is left out of the insert.
                                    If appliedToTxn.SeqNum <> -1 Then
                                        ' SeqNum is bound with its own numeric type, which
                                        ' OracleParameter infers from the value. Zero is not the
                                        ' marker, so a SeqNum of 0 is written.
                                        .Parameters.Add(New OracleParameter("SeqNum", appliedToTxn.SeqNum))
                                        sSQLcmdCol = sSQLcmdCol + ",SeqNum"
                                        sSQLcmdValues = sSQLcmdValues + ",:SeqNum"
                                    End If

                                    ' Example: for a child with TxnID, Amount "50" and SeqNum 0,
                                    ' the text becomes "INSERT INTO appliedtotxnret (
                                    ' TxnID,Amount,SeqNum ) VALUES ( :TxnID,:Amount,:SeqNum )",
                                    ' with three parameters in that order.
                                    sSQLcmd_update = sSQLcmd_update + sSQLcmdCol + " ) VALUES ( " + sSQLcmdValues + " )"

                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    ' The text is assigned last, after every column has been added
                                    ' for this child row.
                                    .CommandText = sSQLcmd_update
                                End With
                                ' Each child row is inserted with its own command. A failure
                                ' stops the rest of this payment's children, and the rows
                                ' deleted or inserted before it are not restored here.
                                commandOracle.ExecuteNonQuery()
                                ' Reached only when the insert returns. A throw skips this line,
                                ' and the Catch below disposes the command instead.
                                commandOracle.Dispose()

                            Next
                            ' An empty name is raised after this payment's child rows, before
                            ' the next payment's delete.
                            RaiseEvent ChildTableEvent("")

                        End If

                    Catch ex As Exception
                        ' Same logging as the first pass. Here sSQLcmd_update holds the last
                        ' child INSERT that was built, or the parent statement if the failure
                        ' came before any child insert was built.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & dr.TxnID & ". " & sSQLcmd_update & " " & ex.Message, gMyName, False)
                        'capture the appropriate info for our dashboard
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                        ' Disposes the child command that failed. If the failure came from the
                        ' delete, commandOracle still points to the last command used, which was
                        ' already disposed, and this disposes it again.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    End Try

                End If
            Next
        End If


    End Sub

End Class
