Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Enumerations
Imports MySql.Data.MySqlClient

Partial Public Class ReceivePayments
#Region "Populate"
#Region "Access"
    ''' <summary>
    ''' Writes each payment header to the receivepayment table, then rebuilds the appliedtotxnret
    ''' rows for each payment in a second pass. A header whose TxnID is already present is updated;
    ''' otherwise it is inserted. Each record runs in its own Try, so a failure is logged, reported
    ''' through NewError, and the loop goes on with the next record. Nothing here runs inside a
    ''' transaction, so rows already written stay when a later record fails or the run is cancelled.
    ''' </summary>
    Private Sub AccessPopulate(_receivePaymentList As List(Of ReceivePayment))
        ' countSql holds only the existence query. It is assigned each time the lookup runs, and
        ' nothing after ExecuteScalar reads it again.
        Dim countSql As String = ""
        ' sSql is shared by the header update, the header insert and the child inserts. Both catch
        ' blocks log whatever text it holds when the exception is raised. Because it lives outside
        ' both loops, it always holds the last statement assigned to it, which may belong to an
        ' earlier record if the failure comes before the current record assigns it.
        Dim sSql As String = ""
        ' sFields collects the column names of an INSERT, and sValues collects the matching
        ' placeholders. The two are always appended in the same step, so the nth column lines up
        ' with the nth placeholder and with the nth parameter.
        Dim sFields As String = ""
        ' Like sFields, sValues is reset before every header insert and every child insert. A
        ' column from a previous record therefore never leaks into the next statement.
        Dim sValues As String = ""
        ' Typed as Object because ExecuteScalar returns Object. It starts as a boxed 0 so that the
        ' first comparison has a value even when the lookup does not run for the first payment.
        Dim intCheckCount As Object = 0
        ' Starts at zero on each call to this method, so the child progress total covers only the
        ' payments in this list. It is a Long so that large lists of applied transactions can be
        ' summed without overflowing an Integer.
        Dim totalAppliedToTxnRet As Long = 0

        ' Payments are written in list order, and each one's header statement completes or fails
        ' before the next payment begins. An empty list leaves both loops idle, raises no events
        ' and changes no counters.
        For Each dr In _receivePaymentList
            ' The cancel check sits inside this Try, but Exit Sub leaves the method directly
            ' without passing through the catch. A cancellation is therefore never logged as an
            ' error.
            Try
                ' Cancellation is checked once per payment, before any database work for it. Exit
                ' Sub also skips the child pass, so every payment written so far keeps whatever
                ' child rows it already had.
                If gCancel Then
                    ' The event is raised before leaving, so listeners learn that the run stopped.
                    ' gCancel is not cleared in this method, so the flag stays set after the
                    ' return.
                    RaiseEvent CancelEvent()
                    ' Leaving here skips both the rest of the header loop and the whole child
                    ' pass. Counters such as gRowsAdded and gRowsUpdated keep the values reached
                    ' so far, and nothing already written is removed.
                    Exit Sub
                End If

                ' Cleared for each payment so that an error raised before the statement is built
                ' does not log SQL left over from the previous payment.
                sSql = ""

                ' Raised once per payment, before the existence lookup.
                RaiseEvent StatusEvent("Sending to database: ReceivePayment")

                'Check if record is already in db
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The lookup runs when at least one of the three conditions holds:
                    ' gSupportUserDataField is true, gAppendData is empty, or gTableHasRecords is
                    ' true. Example: with gAppendData non-empty and the other two False, no count
                    ' is taken and the branch below depends on the carried-over intCheckCount.
                    countSql = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = @TxnID"
                    ' The lookup matches on TxnID alone. A count above 0 leads to the update
                    ' branch.
                    commandAccess = New OleDbCommand(countSql, oConnAccess)
                    ' With a single placeholder, positional binding cannot misplace the value.
                    ' TxnID is passed as its raw string, so the match is an exact comparison with
                    ' the stored TxnID text.
                    commandAccess.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' number of rows with this TxnID. A result of 0 selects the insert branch. Any
                    ' positive result selects the update, whether it is 1 or several duplicates.
                    intCheckCount = commandAccess.ExecuteScalar
                    ' The command is disposed as soon as the count is read, and the variable is
                    ' reused for the write below. The connection oConnAccess is not opened or
                    ' closed here, and it must already be open for ExecuteScalar to run.
                    commandAccess.Dispose()
                End If

                ' intCheckCount is declared outside the loop and is only refreshed when the lookup
                ' above runs. When the lookup is skipped, it keeps the value from the previous
                ' payment, or 0 for the first payment, and that value decides between update and
                ' insert here. It is an Object holding the ExecuteScalar result, so this
                ' comparison is late bound.
                If intCheckCount > 0 Then
                    'SQL Update
                    sSql = "UPDATE receivepayment Set "

                    ' The connection and command text are assigned only after all parameters are
                    ' added. The statement runs once both are in place.
                    commandAccess = New OleDbCommand

                    ' OleDb binds parameters by position, not by name. The order of the
                    ' AddWithValue calls below must therefore match the order in which the
                    ' placeholders appear in sSql. Each field adds its parameter and its SET
                    ' clause in the same step to keep the two in line. Moving one without the
                    ' other would shift every later value into the wrong column.
                    With commandAccess
                        ' The command was just created, so Clear has nothing to remove. It
                        ' guarantees that the first AddWithValue below takes position one, the
                        ' position of the first placeholder in the SET list.
                        .Parameters.Clear()

                        ' TimeCreated is the only SET clause appended without a leading comma.
                        ' When it is empty, the first clause added begins with a comma, and the
                        ' Replace after the field list removes it.
                        If dr.TimeCreated <> "" Then
                            ' Dates, decimals and integers are converted from strings using the
                            ' current culture. A value that does not parse throws here, before
                            ' anything is executed. The catch below then logs it, and this payment
                            ' is neither inserted nor updated.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' Example: with TimeCreated and TimeModified both set, sSql reads
                            ' "UPDATE receivepayment Set TimeCreated
                            ' =@TimeCreated,TimeModified=@TimeModified". The two DateTime
                            ' parameters then occupy positions one and two.
                            sSql &= "TimeCreated =@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSql &= ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            ' Text fields such as EditSequence are bound as the incoming strings,
                            ' with no trimming or length handling here. Any limit on the column is
                            ' applied by the database when ExecuteNonQuery runs, after the whole
                            ' statement has been built.
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSql &= ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Example: "42" binds as the Integer 42. Text outside the Integer
                            ' range, or with non-digit characters, throws and sends this payment
                            ' to the catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sSql &= ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference names, Memo and the custom fields are always part of the SET
                        ' list, and they get DBNull when the incoming value is empty, so an update
                        ' clears them. The remaining fields are left out of the SET list when
                        ' empty, so an update keeps whatever the row already holds for them.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' The clause is appended outside the If, so it is present whichever branch
                        ' bound the value. The clause count therefore always matches the parameter
                        ' count for these always-written fields.
                        sSql &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        sSql &= ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        If dr.TxnDate <> "" Then
                            ' TxnDate uses the same current-culture Convert.ToDateTime as the
                            ' timestamps. A date string the culture cannot read throws, and none
                            ' of the payment's later fields are bound.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSql &= ",TxnDate=@TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sSql &= ",RefNumber=@RefNumber"
                        End If
                        ' Example: "125.50" binds as the Decimal 125.50 under a culture that uses
                        ' '.' as the decimal separator.
                        If dr.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            sSql &= ",TotalAmount=@TotalAmount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        ' The currency reference follows the always-written pattern. An update of
                        ' a payment that arrives with no currency therefore sets both CurrencyRef
                        ' columns to NULL, even if the row held values before.
                        sSql &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If dr.ExchangeRate <> "" Then
                            ' The exchange rate is converted to Decimal rather than Double, so a
                            ' text rate such as "1.25" binds as exactly 1.25 under a culture that
                            ' uses '.' as the decimal separator.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSql &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sSql &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        ' As with the customer and account references, an empty payment method
                        ' binds DBNull here. The update therefore writes NULL into both
                        ' PaymentMethodRef columns instead of keeping the stored ones.
                        sSql &= ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is bracketed because it is a reserved word in Access SQL. The
                        ' placeholder name does not have to match the column, since binding is
                        ' positional.
                        sSql &= ",[Memo]=@FooMemo"
                        If dr.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dr.DepositToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", Convert.DBNull)
                        End If
                        ' The deposit account reference is also always written, so the pair of
                        ' DepositToAccountRef columns is replaced as a unit on every update.
                        sSql &= ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        If dr.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dr.DepositToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", Convert.DBNull)
                        End If
                        sSql &= ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        If dr.UnusedPayment <> "" Then
                            ' UnusedPayment and UnusedCredits are optional amounts. An update
                            ' whose incoming value is empty leaves the stored amount untouched,
                            ' while an insert leaves the column out.
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(dr.UnusedPayment))
                            sSql &= ",UnusedPayment=@UnusedPayment"
                        End If
                        If dr.UnusedCredits <> "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(dr.UnusedCredits))
                            sSql &= ",UnusedCredits=@UnusedCredits"
                        End If
                        ' Each CCTII_ and CCTRI_ field below is written only when non-empty. An
                        ' update whose incoming card details are empty keeps the card values
                        ' already stored in the row.
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            sSql &= ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth <> "" Then
                            ' Integer.Parse accepts leading zeros and applies no range check.
                            ' Example: "07" binds as 7, and "13" would bind as 13 without
                            ' complaint. Text with letters throws, and the payment goes to the
                            ' catch.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dr.CCTII_ExpirationMonth))
                            sSql &= ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dr.CCTII_ExpirationYear))
                            sSql &= ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            sSql &= ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            sSql &= ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            sSql &= ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            sSql &= ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            sSql &= ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            sSql &= ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode <> "" Then
                            ' Integer.Parse with its default style also accepts a leading sign, so
                            ' "-1" binds as the Integer -1 and "0" binds as 0.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dr.CCTRI_ResultCode))
                            sSql &= ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            sSql &= ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            sSql &= ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            sSql &= ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            sSql &= ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            sSql &= ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            sSql &= ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            sSql &= ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            sSql &= ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dr.CCTRI_PaymentGroupingCode))
                            sSql &= ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            sSql &= ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time goes through the same current-culture
                            ' DateTime conversion as the header timestamps, so its text must be
                            ' readable under the current culture.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sSql &= ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The stamp is parsed as a 32-bit Integer. Text above 2147483647
                            ' throws an OverflowException, and the whole payment is logged and
                            ' skipped instead of being partly written.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sSql &= ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            sSql &= ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSql &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dr.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' Each custom field adds its SET clause after the If/Else, so all fifteen
                        ' clauses are always present. The parameter count for this block is always
                        ' fifteen, whatever the input.
                        sSql &= ",CustomField1=@CustomField1"
                        If dr.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dr.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sSql &= ",CustomField2=@CustomField2"
                        If dr.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dr.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sSql &= ",CustomField3=@CustomField3"
                        If dr.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dr.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sSql &= ",CustomField4=@CustomField4"
                        If dr.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dr.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sSql &= ",CustomField5=@CustomField5"
                        If dr.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dr.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sSql &= ",CustomField6=@CustomField6"
                        If dr.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dr.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sSql &= ",CustomField7=@CustomField7"
                        If dr.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dr.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sSql &= ",CustomField8=@CustomField8"
                        If dr.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dr.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sSql &= ",CustomField9=@CustomField9"
                        If dr.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dr.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sSql &= ",CustomField10=@CustomField10"
                        If dr.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dr.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sSql &= ",CustomField11=@CustomField11"
                        If dr.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dr.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sSql &= ",CustomField12=@CustomField12"
                        If dr.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dr.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sSql &= ",CustomField13=@CustomField13"
                        If dr.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dr.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sSql &= ",CustomField14=@CustomField14"
                        If dr.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dr.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sSql &= ",CustomField15=@CustomField15"
                        If dr.UserData <> "" Then
                            ' UserData is the last optional SET clause before the WHERE. When it
                            ' is empty, the update leaves the stored UserData unchanged, unlike
                            ' the custom fields just above.
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSql &= ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified set, the text begins
                        ' "UPDATE receivepayment Set ,TimeModified=@TimeModified" and becomes
                        ' "UPDATE receivepayment Set TimeModified=@TimeModified". The SET list is
                        ' never empty, because the reference, Memo and custom-field clauses are
                        ' always appended.
                        sSql = sSql.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")
                        If dr.TxnID <> "" Then
                            ' TxnID is added last because its placeholder sits in the WHERE clause
                            ' at the end of the statement. With positional binding, it has to come
                            ' after every SET parameter.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            ' The leading space keeps WHERE from joining the last SET clause.
                            ' Example ending: "...,CustomField15=@CustomField15 WHERE
                            ' TxnID=@TxnID", with TxnID bound as the final parameter.
                            sSql &= " WHERE TxnID=@TxnID"
                        End If
                        ' The connection is the same oConnAccess used for the count lookup, so the
                        ' update targets the database that was just checked for this TxnID.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With

                    ' The number of affected rows returned by ExecuteNonQuery is not inspected.
                    ' gRowsUpdated rises whenever the call returns without throwing.
                    commandAccess.ExecuteNonQuery()
                    ' Disposed before the counter is raised. If ExecuteNonQuery throws, this line
                    ' is skipped, and the catch disposes the command instead.
                    commandAccess.Dispose()

                    ' gRowsUpdated is not reset in this method, so after the loop it includes
                    ' whatever value it held on entry plus one for each successful update.
                    gRowsUpdated += 1
                Else
#Region "InsertSQL"
                    'SQL Insert
                    sFields = ""
                    ' Both lists start empty for each insert. The header's column list is never
                    ' mixed with the child-row lists, which are reset separately in the second
                    ' pass.
                    sValues = ""
                    ' The opening text ends with "( " so the column list can follow directly. The
                    ' closing " ) VALUES ( " is added only after every field has been considered.
                    sSql = "INSERT INTO receivepayment ( "

                    ' A fresh command is built for each insert. The previous one was disposed
                    ' after the count lookup or after an earlier write.
                    commandAccess = New OleDbCommand

                    ' Every insert begins with TxnID when it is present. Each later column and
                    ' placeholder is appended with a leading comma, in the same order as its
                    ' parameter.
                    With commandAccess
                        ' As in the update, the parameter list starts empty. The first parameter
                        ' added below takes position one, matching the first column name in
                        ' sFields.
                        .Parameters.Clear()

                        If dr.TxnID <> "" Then
                            ' TxnID is appended without a leading comma because it is the first
                            ' column. Every later field brings its own comma, so the lists stay
                            ' comma-separated when TxnID is present.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sFields &= "TxnID"
                            sValues &= "@TxnID"
                        End If
                        If dr.TimeCreated <> "" Then
                            ' The insert converts each field with the same functions as the
                            ' update. A value that fails to parse fails in either branch, and the
                            ' payment is logged rather than written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sFields &= ",TimeCreated"
                            sValues &= ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sFields &= ",TimeModified"
                            sValues &= ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sFields &= ",EditSequence"
                            sValues &= ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sFields &= ",TxnNumber"
                            sValues &= ",@TxnNumber"
                        End If
                        If dr.CustomerRef_ListID <> "" Then
                            ' Unlike the update, reference names are added to the insert only when
                            ' non-empty. An empty CustomerRef_ListID leaves the column out instead
                            ' of binding DBNull.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            sFields &= ",CustomerRef_ListID"
                            sValues &= ",@CustomerRef_ListID"
                        End If
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            sFields &= ",CustomerRef_FullName"
                            sValues &= ",@CustomerRef_FullName"
                        End If
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            sFields &= ",ARAccountRef_ListID"
                            sValues &= ",@ARAccountRef_ListID"
                        End If
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            sFields &= ",ARAccountRef_FullName"
                            sValues &= ",@ARAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sFields &= ",TxnDate"
                            sValues &= ",@TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sFields &= ",RefNumber"
                            sValues &= ",@RefNumber"
                        End If
                        If dr.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            sFields &= ",TotalAmount"
                            sValues &= ",@TotalAmount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            sFields &= ",CurrencyRef_ListID"
                            sValues &= ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            sFields &= ",CurrencyRef_FullName"
                            sValues &= ",@CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sFields &= ",ExchangeRate"
                            sValues &= ",@ExchangeRate"
                        End If
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sFields &= ",TotalAmountInHomeCurrency"
                            sValues &= ",@TotalAmountInHomeCurrency"
                        End If
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                            sFields &= ",PaymentMethodRef_ListID"
                            sValues &= ",@PaymentMethodRef_ListID"
                        End If
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                            sFields &= ",PaymentMethodRef_FullName"
                            sValues &= ",@PaymentMethodRef_FullName"
                        End If
                        If dr.Memo <> "" Then
                            ' Memo is listed only when present, whereas the update always sets it.
                            ' The bracketed [Memo] column name and the @FooMemo placeholder are
                            ' paired here exactly as in the update.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            sFields &= ",[Memo]"
                            sValues &= ",@FooMemo"
                        End If
                        If dr.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dr.DepositToAccountRef_ListID)
                            sFields &= ",DepositToAccountRef_ListID"
                            sValues &= ",@DepositToAccountRef_ListID"
                        End If
                        If dr.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dr.DepositToAccountRef_FullName)
                            sFields &= ",DepositToAccountRef_FullName"
                            sValues &= ",@DepositToAccountRef_FullName"
                        End If
                        If dr.UnusedPayment <> "" Then
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(dr.UnusedPayment))
                            sFields &= ",UnusedPayment"
                            sValues &= ",@UnusedPayment"
                        End If
                        If dr.UnusedCredits <> "" Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(dr.UnusedCredits))
                            sFields &= ",UnusedCredits"
                            sValues &= ",@UnusedCredits"
                        End If
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            sFields &= ",CCTII_CreditCardNumber"
                            sValues &= ",@CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth <> "" Then
                            ' The expiry month and year are parsed with Integer.Parse exactly as
                            ' in the update, so "07" again binds as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dr.CCTII_ExpirationMonth))
                            sFields &= ",CCTII_ExpirationMonth"
                            sValues &= ",@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dr.CCTII_ExpirationYear))
                            sFields &= ",CCTII_ExpirationYear"
                            sValues &= ",@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            sFields &= ",CCTII_NameOnCard"
                            sValues &= ",@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            sFields &= ",CCTII_CreditCardAddress"
                            sValues &= ",@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            sFields &= ",CCTII_CreditCardPostalCode"
                            sValues &= ",@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            sFields &= ",CCTII_CommercialCardCode"
                            sValues &= ",@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            sFields &= ",CCTII_TransactionMode"
                            sValues &= ",@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            sFields &= ",CCTII_CreditCardTxnType"
                            sValues &= ",@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dr.CCTRI_ResultCode))
                            sFields &= ",CCTRI_ResultCode"
                            sValues &= ",@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            sFields &= ",CCTRI_ResultMessage"
                            sValues &= ",@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            sFields &= ",CCTRI_CreditCardTransID"
                            sValues &= ",@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            sFields &= ",CCTRI_MerchantAccountNumber"
                            sValues &= ",@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            sFields &= ",CCTRI_AuthorizationCode"
                            sValues &= ",@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            sFields &= ",CCTRI_AVSStreet"
                            sValues &= ",@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            sFields &= ",CCTRI_AVSZip"
                            sValues &= ",@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            sFields &= ",CCTRI_CardSecurityCodeMatch"
                            sValues &= ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            sFields &= ",CCTRI_ReconBatchID"
                            sValues &= ",@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dr.CCTRI_PaymentGroupingCode))
                            sFields &= ",CCTRI_PaymentGroupingCode"
                            sValues &= ",@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            sFields &= ",CCTRI_PaymentStatus"
                            sValues &= ",@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sFields &= ",CCTRI_TxnAuthorizationTime"
                            sValues &= ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sFields &= ",CCTRI_TxnAuthorizationStamp"
                            sValues &= ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            sFields &= ",CCTRI_ClientTransID"
                            sValues &= ",@CCTRI_ClientTransID"
                        End If
                        If dr.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as text, with no GUID parsing, so its stored
                            ' form is whatever string arrived.
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sFields &= ",ExternalGUID"
                            sValues &= ",@ExternalGUID"
                        End If
                        ' Custom fields are always listed in the insert and are bound to DBNull
                        ' when empty. Every other optional field is left out of the column list
                        ' when empty, so the table's own default applies to it.
                        If dr.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dr.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column and placeholder are appended after the If/Else, so each
                        ' custom field is always present in both lists, bound either to its text
                        ' or to DBNull.
                        sFields &= ",CustomField1"
                        sValues &= ",@CustomField1"
                        If dr.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dr.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sFields &= ",CustomField2"
                        sValues &= ",@CustomField2"
                        If dr.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dr.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sFields &= ",CustomField3"
                        sValues &= ",@CustomField3"
                        If dr.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dr.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sFields &= ",CustomField4"
                        sValues &= ",@CustomField4"
                        If dr.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dr.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sFields &= ",CustomField5"
                        sValues &= ",@CustomField5"
                        If dr.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dr.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sFields &= ",CustomField6"
                        sValues &= ",@CustomField6"
                        If dr.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dr.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sFields &= ",CustomField7"
                        sValues &= ",@CustomField7"
                        If dr.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dr.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sFields &= ",CustomField8"
                        sValues &= ",@CustomField8"
                        If dr.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dr.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sFields &= ",CustomField9"
                        sValues &= ",@CustomField9"
                        If dr.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dr.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sFields &= ",CustomField10"
                        sValues &= ",@CustomField10"
                        If dr.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dr.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sFields &= ",CustomField11"
                        sValues &= ",@CustomField11"
                        If dr.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dr.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sFields &= ",CustomField12"
                        sValues &= ",@CustomField12"
                        If dr.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dr.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sFields &= ",CustomField13"
                        sValues &= ",@CustomField13"
                        If dr.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dr.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sFields &= ",CustomField14"
                        sValues &= ",@CustomField14"
                        If dr.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dr.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sFields &= ",CustomField15"
                        sValues &= ",@CustomField15"
                        If dr.UserData <> "" Then
                            ' UserData is the last optional column. When it is absent,
                            ' CustomField15 ends both lists.
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sFields &= ",UserData"
                            sValues &= ",@UserData"
                        End If

                        ' Example: a payment with only TxnID, TxnNumber and Memo set still lists
                        ' all fifteen custom fields. That gives "INSERT INTO receivepayment (
                        ' TxnID,TxnNumber,[Memo],CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TxnNumber,@FooMemo,@CustomField1,...,@CustomField15 )".
                        sSql &= sFields & " ) VALUES ( " & sValues & " )"

                        ' The insert runs on the same open connection used by the count lookup and
                        ' the update branch.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With

                    ' If the insert throws, gRowsAdded is not raised and the catch logs the full
                    ' INSERT text built above.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Like gRowsUpdated, gRowsAdded is not reset in this method. Its value after
                    ' the loop includes whatever it held on entry.
                    gRowsAdded += 1
                    'SQL Insert
#End Region
                End If

                ' Reports the sum of the added and updated counters against gtotalRecord. A failed
                ' payment increments neither counter, so the first value can finish below the
                ' total. Example: 3 inserts and 2 updates report 5.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Reached only when the header write succeeded, so this total counts only the
                ' child rows of written payments. Example: two payments with 2 and 3 applied
                ' transactions give 5. It serves as the total for child progress in the pass
                ' below.
                totalAppliedToTxnRet += dr.appliedToTxnRetList.Count

            Catch ex As Exception
                ' The logged text holds the SQL with its placeholders only; parameter values are
                ' not part of it. The loop then continues with the next payment.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The message joins the TxnID, the statement text and the exception message.
                ' Example: for TxnID "ABC-1" failing on a bad date, the entry begins "Error
                ' Populating Access db. TxnID:ABC-1. UPDATE receivepayment Set ..." followed by
                ' the exception text.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dr.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                ' NewError is called once per failed payment, after the log entry, with the table
                ' name TableNameQB, a fixed context string, the exception message and an empty
                ' fourth argument.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

#Region "line item list"
        ' Child rows are handled in a separate pass, after every header has been written, and only
        ' when gSupportSubTablesPopulate is set. A payment is processed here even if its header
        ' write failed above.
        If gSupportSubTablesPopulate Then
            ' The list is walked again from its start. Here dr is a new loop variable that holds
            ' each payment in turn, the same order as in the header pass.
            For Each dr In _receivePaymentList
                ' A payment with no applied transactions is skipped before the delete. Any child
                ' rows already stored for its TxnID therefore stay in place.
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' One Try per payment bounds the damage of a child failure to that payment's
                    ' remaining rows. Payments later in the list are still processed.
                    Try
                        ' Checked once per payment, not per child row. Once a payment's delete has
                        ' run, its inserts follow unless one of them throws.
                        If gCancel Then
                            ' Because this check runs once per payment, cancellation takes effect
                            ' only between payments. A payment whose child rows have begun is
                            ' never cut off here.
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the closing ChildTableEvent("") for the current
                            ' table, and it leaves later payments' child rows as they were in the
                            ' database.
                            Exit Sub
                        End If

                        'clear child subset rows from db
                        DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)

                        ' Raised after the delete has run, so listeners see the child table named
                        ' only once the old rows for this TxnID are gone.
                        RaiseEvent ChildTableEvent("AppliedToTxnRet")
                        RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                        ' The old rows for this TxnID were removed just above, so the inserts
                        ' below rebuild the set instead of adding duplicates on a rerun. The
                        ' delete and the inserts are separate statements with no transaction. If
                        ' an insert fails, the rows inserted before it remain, and the catch skips
                        ' the rest of this payment's list.
                        Dim count As Long = 0
                        ' Child rows are inserted in list order. With no ORDER BY anywhere here,
                        ' any ordering that readers rely on comes from SeqNum rather than from
                        ' insertion order.
                        For Each drc In dr.appliedToTxnRetList
                            ' count is raised before the event, so the first row reports 1 and the
                            ' last row reports the size of this payment's list.
                            count += 1
                            ' count restarts at 1 for each payment. The second argument is the
                            ' total built up in the first pass.
                            RaiseEvent ChildRecordEvent(count, totalAppliedToTxnRet)
                            ' Reset for every child row, so each INSERT lists only the fields that
                            ' this row actually carries.
                            sFields = ""
                            sValues = ""
                            ' The child statement starts the same way as the header insert and is
                            ' completed with " ) VALUES ( " after all fields are considered.
                            sSql = "INSERT INTO appliedtotxnret ( "

                            ' Each child row gets its own command. As with the header, the order
                            ' of parameters must follow the column order built alongside them.
                            commandAccess = New OleDbCommand

                            With commandAccess
                                ' Each child command is new, so Clear again ensures that the
                                ' child's TxnID, when present, takes position one.
                                .Parameters.Clear()

                                ' As in the header insert, the child's TxnID is the only column
                                ' added without a leading comma.
                                If drc.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", drc.TxnID)
                                    sFields &= "TxnID"
                                    sValues &= "@TxnID"
                                End If
                                If drc.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", drc.TxnType)
                                    sFields &= ",TxnType"
                                    sValues &= ",@TxnType"
                                End If
                                If drc.TxnDate <> "" Then
                                    ' The child's TxnDate is converted with current-culture
                                    ' Convert.ToDateTime. A bad date throws and ends this
                                    ' payment's child inserts.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(drc.TxnDate))
                                    sFields &= ",TxnDate"
                                    sValues &= ",@TxnDate"
                                End If
                                If drc.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", drc.RefNumber)
                                    sFields &= ",RefNumber"
                                    sValues &= ",@RefNumber"
                                End If
                                If drc.BalanceRemaining <> "" Then
                                    ' The remaining-balance and credit fields are converted to
                                    ' Decimal. Example: "10.00" binds as 10.00, and an empty
                                    ' string leaves the column out of the insert.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(drc.BalanceRemaining))
                                    sFields &= ",BalanceRemaining"
                                    sValues &= ",@BalanceRemaining"
                                End If
                                If drc.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(drc.CreditRemaining))
                                    sFields &= ",CreditRemaining"
                                    sValues &= ",@CreditRemaining"
                                End If
                                If drc.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(drc.CreditRemainingInHomeCurrency))
                                    sFields &= ",CreditRemainingInHomeCurrency"
                                    sValues &= ",@CreditRemainingInHomeCurrency"
                                End If
                                If drc.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(drc.RefundAmountInHomeCurrency))
                                    sFields &= ",RefundAmountInHomeCurrency"
                                    sValues &= ",@RefundAmountInHomeCurrency"
                                End If
                                If drc.Amount <> "" Then
                                    ' Amount and DiscountAmount follow the same rule: they are
                                    ' converted to Decimal when present and omitted when empty, so
                                    ' the column falls back to the table's default.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(drc.Amount))
                                    sFields &= ",Amount"
                                    sValues &= ",@Amount"
                                End If
                                If drc.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(drc.DiscountAmount))
                                    sFields &= ",DiscountAmount"
                                    sValues &= ",@DiscountAmount"
                                End If
                                If drc.DiscountAccountRef_ListID <> "" Then
                                    ' The discount account and class references are written only
                                    ' when present. Unlike the header's references, an empty value
                                    ' is omitted rather than bound to DBNull.
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", drc.DiscountAccountRef_ListID)
                                    sFields &= ",DiscountAccountRef_ListID"
                                    sValues &= ",@DiscountAccountRef_ListID"

                                End If

                                If drc.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", drc.DiscountAccountRef_FullName)
                                    sFields &= ",DiscountAccountRef_FullName"
                                    sValues &= ",@DiscountAccountRef_FullName"
                                End If

                                If drc.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", drc.DiscountClassRef_ListID)
                                    sFields &= ",DiscountClassRef_ListID"
                                    sValues &= ",@DiscountClassRef_ListID"
                                End If
                                If drc.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", drc.DiscountClassRef_FullName)
                                    sFields &= ",DiscountClassRef_FullName"
                                    sValues &= ",@DiscountClassRef_FullName"
                                End If
                                ' The parent link is taken from the child item as given; it is not
                                ' filled from dr.TxnID here.
                                If drc.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", drc.PARENT_IDKEY)
                                    sFields &= ",PARENT_IDKEY"
                                    sValues &= ",@PARENT_IDKEY"
                                End If
                                'Add SeqNum
                                If Not drc.SeqNum = -1 Then
                                    ' A SeqNum of -1 means there is no sequence number, and the
                                    ' column is left out. Any other value is bound as its string
                                    ' text; for example, 3 binds as "3".
                                    .Parameters.AddWithValue("@SeqNum", drc.SeqNum.ToString)
                                    ' The column and placeholder are appended after the parameter,
                                    ' the same order used for every other field, so SeqNum always
                                    ' comes last when it is present.
                                    sFields &= ",SeqNum"
                                    sValues &= ",@SeqNum"
                                End If

                                ' Example: a child with only TxnID, Amount and SeqNum 3 gives
                                ' "INSERT INTO appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )", bound as the TxnID text, the Decimal
                                ' amount and "3".
                                sSql &= sFields & " ) VALUES ( " & sValues & " )"

                                ' Child rows use the same open connection as the headers. No
                                ' separate connection or transaction is set up for them.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With

                            ' Child inserts do not touch gRowsAdded or gRowsUpdated, so the record
                            ' progress reported in the first pass counts headers only.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed after each child row. When an insert throws, this line is
                            ' skipped and the catch below disposes the command.
                            commandAccess.Dispose()

                        Next

                        ' An empty name signals that the child table is finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' One catch covers all of this payment's child rows. A failure stops its
                        ' remaining inserts and logs the failing statement text, and the loop
                        ' moves on to the next payment.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' The log entry names the parent payment's TxnID, not the child row's,
                        ' together with the child INSERT text held in sSql at the time of failure.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dr.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                        ' NewError reports the child failure under the same table name TableNameQB
                        ' and context string as a header failure, so the two cannot be told apart
                        ' by those arguments alone.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If
#End Region
    End Sub
#End Region 'Access
#End Region 'Populate
End Class
