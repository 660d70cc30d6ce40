Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Data
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class ReceivePayments


#Region "Database Operations"


    ''' <summary>
    ''' Populate MySQL server db
    ''' </summary>
    Private Sub MySQLServerPopulate(_receivePaymentList As List(Of ReceivePayment))
        ' Writes each payment to receivepayment, updating it when its TxnID is already there and
        ' inserting it otherwise. When gSupportSubTablesPopulate is set, a second pass writes each
        ' payment's applied-to rows to appliedtotxnret. Each payment, and each payment's child
        ' list, has its own Try, so one failure is logged and the loop carries on. No transaction
        ' is used, so rows written before a failure or a cancel stay in the database.
        Dim sqlCheck As String = ""
        ' Each statement is built as text in this one variable, in both passes. The Catch blocks
        ' log it, so the log shows whatever text was last built.
        Dim sqlquery As String = ""
        ' Before each INSERT these are reset to empty, whether the row is a payment or an
        ' applied-to row. The UPDATE path does not use them.
        Dim columns As String = ""
        ' Each column fragment appended to columns has a matching parameter-name fragment appended
        ' here, at the same point and in the same order.
        Dim values As String = ""
        ' This is held as Object because ExecuteScalar returns Object. The > 0 test below compares
        ' it through late binding.
        Dim recordExists As Object = 0
        ' This is the running total of applied-to rows over the payments written in the first
        ' loop, and it is passed as the total to ChildRecordEvent. For example, three payments
        ' with 2, 0 and 4 rows give 6.
        Dim subRecNum As Long = 0
        ' This gets no initial value and defaults to 0. The child pass sets it back to 0 for each
        ' payment, so it only counts within one payment's list.
        Dim recNum As Long

        ' Payments are written in list order. When this is called from AddRecords or ModRecords,
        ' the list comes from parsing a single response, and those callers then use its first
        ' element.
        For Each dr As ReceivePayment In _receivePaymentList
            ' Everything that can throw for one payment falls into this Catch: the date, decimal
            ' and integer conversions, the existence check and the final write. The row counters,
            ' RecordEvent and the subRecNum total are then skipped for that payment.
            Try

                ' This is checked once per payment, before any write. A cancel keeps the payments
                ' already written, and because Exit Sub leaves the whole method, it also skips the
                ' child-table pass.
                If gCancel = True Then
                    ' CancelEvent is raised at most once per call, because Exit Sub follows at
                    ' once and neither loop continues.
                    RaiseEvent CancelEvent()
                    ' Payments earlier in the list keep their rows. The payment under this check,
                    ' and every payment after it, gets no row from this call.
                    Exit Sub
                End If

                ' This is cleared so that the Catch logs only text built for this payment.
                sqlquery = ""
                ' This is raised once per payment with the same text, before the existence check.
                RaiseEvent StatusEvent("Sending to database: ReceivePayment")

                ' Check if QB record is already in MySQL database.  If so do an update.  Otherwise do an insert
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Check if TxnID is in database
                    sqlCheck = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = @TxnID"
                    ' This method never opens or closes oConnMySQL, so the connection has to be
                    ' open before it is called, or every command fails into the Catch.
                    commandMySQL = New MySqlCommand(sqlCheck, oConnMySQL)
                    ' The TxnID is bound as a parameter, not spliced into the SQL text. Quotes or
                    ' other characters in it therefore cannot change the statement.
                    commandMySQL.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' MySQL returns COUNT(*) as a 64-bit integer, never NULL. Any count above 0
                    ' takes the update path, and that UPDATE then changes every row with this
                    ' TxnID, including duplicates.
                    recordExists = commandMySQL.ExecuteScalar
                    ' The count command is disposed once its scalar has been read. The field is
                    ' then free for the command that performs the update or insert.
                    commandMySQL.Dispose()
                End If

                ' Update record to database
                If recordExists > 0 Then
                    ' Only the SET list is built from here on. The WHERE clause is appended last,
                    ' after every field.
                    sqlquery = "UPDATE receivepayment Set "

                    ' Handle fields
                    commandMySQL = New MySqlCommand
                    ' This command has no text or connection yet. Both are assigned at the end of
                    ' the With block, once every parameter and fragment has been added.
                    With commandMySQL
                        ' Each test of the form X = "" = False below reads as (X = "") = False,
                        ' that is, the field is not empty. VB string comparison treats Nothing as
                        ' equal to "", so a field left as Nothing is skipped the same way as an
                        ' empty one. AddWithValue takes its type from the .NET value, so dates,
                        ' decimals and integers go in typed rather than as text.
                        .Parameters.Clear()

                        ' Set values in the parameters.  If there are not values set above only set sqlquery once.
                        If dr.TimeCreated = "" = False Then
                            ' Convert.ToDateTime reads the timestamp text with the current
                            ' culture. Text it cannot read throws FormatException, and the payment
                            ' goes to the Catch with no row changed.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' This is the only SET fragment written without a leading comma. Every
                            ' later fragment starts with ",", so this one has to stay first in the
                            ' list.
                            sqlquery &= "TimeCreated =@TimeCreated"
                        End If
                        ' Like TimeCreated, this is bound as a DateTime, so MySQL gets a typed
                        ' value and not the raw text.
                        If dr.TimeModified = "" = False Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlquery &= ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is stored as the text parsed from the response. It is never
                        ' converted, so any characters it contains are kept as they are.
                        If dr.EditSequence = "" = False Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlquery &= ",EditSequence=@EditSequence"
                        End If
                        ' An empty TxnNumber never reaches Integer.Parse, so blank text cannot be
                        ' what makes this conversion throw.
                        If dr.TxnNumber = "" = False Then
                            ' Integer.Parse throws on text that is not a whole number or lies
                            ' outside the Int32 range, for example 3000000000. The Catch then logs
                            ' the payment, and the loop moves on without writing it.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            sqlquery &= ",TxnNumber=@TxnNumber"
                        End If
                        ' In an update, reference, memo and custom fields are always in the SET
                        ' list, and a blank value is sent as DBNull, so a blank clears what was
                        ' stored. Fields tested without an Else, such as TxnDate, TotalAmount or
                        ' the card fields, are left out when blank and keep their stored value.
                        If dr.CustomerRef_ListID = "" = False Then
                            ' Because a blank value leads to the Else, the parameter is always
                            ' present. That matches the fragment appended after the If.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, and the provider sends it as SQL
                            ' NULL. Writing this parameter into the SET list therefore clears the
                            ' stored value.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' The fragment is appended outside the If, so this column appears in every
                        ' UPDATE statement this method builds.
                        sqlquery &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If dr.CustomerRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If dr.ARAccountRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        sqlquery &= ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If dr.ARAccountRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        sqlquery &= ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        If dr.TxnDate = "" = False Then
                            ' A blank TxnDate leaves both the parameter and the fragment out, so
                            ' the row keeps the date it already had.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlquery &= ",TxnDate=@TxnDate"
                        End If
                        If dr.RefNumber = "" = False Then
                            ' RefNumber is optional. When blank it is not in the SET list, and
                            ' unlike Memo it is not cleared to NULL.
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sqlquery &= ",RefNumber=@RefNumber"
                        End If
                        If dr.TotalAmount = "" = False Then
                            ' Convert.ToDecimal and Convert.ToDateTime parse with the current
                            ' culture. A value such as "1,234.50" can fail or give another number
                            ' where the comma is the decimal separator.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            ' The fragment is added only together with its parameter, so the
                            ' statement never names @TotalAmount unless the parameter exists.
                            sqlquery &= ",TotalAmount=@TotalAmount"
                        End If
                        If dr.CurrencyRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sqlquery &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sqlquery &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If dr.ExchangeRate = "" = False Then
                            ' An ExchangeRate of "1.25" becomes the decimal 1.25 under a culture
                            ' whose decimal separator is a point. Under a culture that uses a
                            ' comma, that text does not parse as 1.25.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sqlquery &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.TotalAmountInHomeCurrency = "" = False Then
                            ' This amount follows the same optional rule as TotalAmount. If it is
                            ' blank, the stored home-currency amount stays as it was.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sqlquery &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If dr.PaymentMethodRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                        Else
                            ' A missing payment method clears both stored fields, the ListID and
                            ' the FullName, because each has its own DBNull branch.
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        sqlquery &= ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If dr.PaymentMethodRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sqlquery &= ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        If dr.Memo = "" = False Then
                            ' Memo follows the reference-field rule in an update, so an empty memo
                            ' here removes any memo already stored.
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sqlquery &= ",Memo=@Memo"
                        If dr.DepositToAccountRef_ListID = "" = False Then
                            ' The deposit account pair is handled like the customer and A/R
                            ' account pairs. Both columns are always written.
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dr.DepositToAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", Convert.DBNull)
                        End If
                        sqlquery &= ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        If dr.DepositToAccountRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dr.DepositToAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", Convert.DBNull)
                        End If
                        sqlquery &= ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        If dr.UnusedPayment = "" = False Then
                            ' UnusedPayment and UnusedCredits are converted with
                            ' Convert.ToDecimal. Text it cannot read throws before anything is
                            ' executed for this payment.
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(dr.UnusedPayment))
                            sqlquery &= ",UnusedPayment=@UnusedPayment"
                        End If
                        If dr.UnusedCredits = "" = False Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(dr.UnusedCredits))
                            sqlquery &= ",UnusedCredits=@UnusedCredits"
                        End If

                        ' Card fields follow the optional-field rule. Each one is written only
                        ' when it is not blank, so on update a blank keeps what the row already
                        ' holds.
                        If dr.CCTII_CreditCardNumber = "" = False Then
                            ' The card number is kept as text and never parsed, so leading zeros
                            ' and separators are stored exactly as received.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            sqlquery &= ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth = "" = False Then
                            ' A value like "07" parses to 7. Blank text never reaches Parse
                            ' because of the test above.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dr.CCTII_ExpirationMonth))
                            sqlquery &= ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear = "" = False Then
                            ' The expiration year goes through Integer.Parse like the month. A
                            ' four-digit year such as "2031" is stored as the integer 2031.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dr.CCTII_ExpirationYear))
                            sqlquery &= ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard = "" = False Then
                            ' Name, address and postal code on the card are plain text fields.
                            ' They are bound as strings with no conversion.
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            sqlquery &= ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            sqlquery &= ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            sqlquery &= ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            sqlquery &= ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode = "" = False Then
                            ' TransactionMode and CreditCardTxnType are stored as the text
                            ' received. Nothing here checks them against a list of allowed values.
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            sqlquery &= ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            sqlquery &= ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode = "" = False Then
                            ' A ResultCode of "0" is stored as the integer 0. Text with a
                            ' fraction, such as "0.0", throws FormatException under Integer.Parse.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dr.CCTRI_ResultCode))
                            sqlquery &= ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage = "" = False Then
                            ' The result message is free text. Its length is not checked here, so
                            ' the column's own limit decides whether a long message is accepted.
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            sqlquery &= ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            sqlquery &= ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            sqlquery &= ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            sqlquery &= ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            sqlquery &= ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            sqlquery &= ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            sqlquery &= ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            sqlquery &= ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode = "" = False Then
                            ' The grouping code is parsed to an integer. Like the other
                            ' Integer.Parse fields, this sends the whole payment to the Catch when
                            ' the text is not a whole number.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dr.CCTRI_PaymentGroupingCode))
                            sqlquery &= ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            sqlquery &= ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime = "" = False Then
                            ' The authorization time is the only card-result field bound as a
                            ' DateTime. It uses the same culture-dependent parsing as the payment
                            ' timestamps.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sqlquery &= ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp = "" = False Then
                            ' The authorization stamp must fit in an Int32. Text above 2147483647
                            ' throws OverflowException, and then nothing is written for the
                            ' payment.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sqlquery &= ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            sqlquery &= ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If

                        ' ExternalGUID is stored as text. It is left out when blank, so an update
                        ' keeps the stored value.
                        If dr.ExternalGUID = "" = False Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlquery &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' CustomField1 to CustomField15 are always in the SET list, so a blank
                        ' custom field becomes NULL on update.
                        If dr.CustomField1 = "" = False Then
                            .Parameters.AddWithValue("@CustomField1", dr.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField1=@CustomField1"
                        If dr.CustomField2 = "" = False Then
                            .Parameters.AddWithValue("@CustomField2", dr.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField2=@CustomField2"
                        If dr.CustomField3 = "" = False Then
                            .Parameters.AddWithValue("@CustomField3", dr.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField3=@CustomField3"
                        If dr.CustomField4 = "" = False Then
                            .Parameters.AddWithValue("@CustomField4", dr.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField4=@CustomField4"
                        If dr.CustomField5 = "" = False Then
                            .Parameters.AddWithValue("@CustomField5", dr.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField5=@CustomField5"
                        If dr.CustomField6 = "" = False Then
                            .Parameters.AddWithValue("@CustomField6", dr.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField6=@CustomField6"
                        If dr.CustomField7 = "" = False Then
                            .Parameters.AddWithValue("@CustomField7", dr.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField7=@CustomField7"
                        If dr.CustomField8 = "" = False Then
                            .Parameters.AddWithValue("@CustomField8", dr.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField8=@CustomField8"
                        If dr.CustomField9 = "" = False Then
                            .Parameters.AddWithValue("@CustomField9", dr.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField9=@CustomField9"
                        If dr.CustomField10 = "" = False Then
                            .Parameters.AddWithValue("@CustomField10", dr.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField10=@CustomField10"
                        If dr.CustomField11 = "" = False Then
                            .Parameters.AddWithValue("@CustomField11", dr.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField11=@CustomField11"
                        If dr.CustomField12 = "" = False Then
                            .Parameters.AddWithValue("@CustomField12", dr.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField12=@CustomField12"
                        If dr.CustomField13 = "" = False Then
                            .Parameters.AddWithValue("@CustomField13", dr.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField13=@CustomField13"
                        If dr.CustomField14 = "" = False Then
                            .Parameters.AddWithValue("@CustomField14", dr.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlquery &= ",CustomField14=@CustomField14"
                        If dr.CustomField15 = "" = False Then
                            .Parameters.AddWithValue("@CustomField15", dr.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' From here on, the SET list always holds the fifteen custom-field
                        ' fragments and the reference fragments, even when nothing else was set.
                        sqlquery &= ",CustomField15=@CustomField15"
                        ' UserData is written only when it has a value, so an update with a blank
                        ' UserData keeps the stored one.
                        If dr.UserData = "" = False Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            ' This is the last SET fragment. Anything appended after it belongs to
                            ' the WHERE clause, not to the SET list.
                            sqlquery &= ",UserData=@UserData"
                        End If
                        ' If TimeCreated is blank, the first fragment added starts with a comma.
                        ' The text then reads "UPDATE receivepayment Set ,CustomerRef_ListID=...",
                        ' and this Replace drops that comma. If TimeCreated is set, the text
                        ' contains no "Set ," and nothing changes.
                        sqlquery = sqlquery.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")
                        ' The WHERE clause limits the update to this payment. It carries the same
                        ' TxnID value that the existence check counted.
                        If dr.TxnID = "" = False Then
                            ' This command is new, so @TxnID has to be bound again here. The count
                            ' command that bound it earlier has already been disposed.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sqlquery &= " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is assigned only after every parameter and fragment has
                        ' been added. Building the statement touches the database in no way until
                        ' ExecuteNonQuery.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' CommandText is assigned once, after the Replace and the WHERE clause.
                        ' The command runs exactly the text that the Catch would log.
                        .CommandText = sqlquery
                    End With

                    ' The affected-row count returned here is not read. An UPDATE that matches no
                    ' row still counts as updated below.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed before the counter is incremented. The Catch
                    ' disposes it only if ExecuteNonQuery threw.
                    commandMySQL.Dispose()
                    ' This is counted only after the statement runs without throwing. A payment
                    ' whose update throws adds to neither counter.
                    gRowsUpdated += 1
                Else
                    ' Insert record into database
                    columns = ""
                    ' Both lists are emptied for this payment's insert. Text from an earlier
                    ' payment never leaks into this statement.
                    values = ""
                    ' Columns and values grow in step. Every column appended has its matching
                    ' @name appended to values, so the two lists keep the same order and count.
                    sqlquery = "INSERT INTO receivepayment ( "

                    ' Handle fields
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' This command was just created with an empty parameter list, so this
                        ' Clear leaves it as it was.
                        .Parameters.Clear()

                        ' Set values in the parameters
                        If dr.TxnID = "" = False Then
                            ' TxnID is the only insert column written without a leading comma.
                            ' Every later column and value begins with ",", so TxnID has to stay
                            ' first in both lists.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            columns &= "TxnID"
                            values &= "@TxnID"
                        End If
                        If dr.TimeCreated = "" = False Then
                            ' The insert uses the same conversions as the update. A timestamp that
                            ' cannot be read stops the insert just as it stops the update.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            columns &= ",TimeCreated"
                            values &= ",@TimeCreated"
                        End If
                        If dr.TimeModified = "" = False Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            columns &= ",TimeModified"
                            values &= ",@TimeModified"
                        End If
                        If dr.EditSequence = "" = False Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            columns &= ",EditSequence"
                            values &= ",@EditSequence"
                        End If
                        If dr.TxnNumber = "" = False Then
                            ' The integer conversion runs while the statement is being built. A
                            ' bad TxnNumber therefore throws before the INSERT text is complete.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            columns &= ",TxnNumber"
                            values &= ",@TxnNumber"
                        End If
                        ' On insert, a blank reference field is left out of the column list rather
                        ' than sent as DBNull, so the column gets whatever the table supplies for
                        ' a missing column. The custom fields below are the exception.
                        If dr.CustomerRef_ListID = "" = False Then
                            ' No DBNull is bound here. A blank ListID adds neither the parameter
                            ' nor the column, so the two lists stay matched.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            columns &= ",CustomerRef_ListID"
                            values &= ",@CustomerRef_ListID"
                        End If
                        If dr.CustomerRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            columns &= ",CustomerRef_FullName"
                            values &= ",@CustomerRef_FullName"
                        End If
                        If dr.ARAccountRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            columns &= ",ARAccountRef_ListID"
                            values &= ",@ARAccountRef_ListID"
                        End If
                        If dr.ARAccountRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            columns &= ",ARAccountRef_FullName"
                            values &= ",@ARAccountRef_FullName"
                        End If
                        If dr.TxnDate = "" = False Then
                            ' On insert a blank TxnDate leaves the column out, the same as on
                            ' update.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            columns &= ",TxnDate"
                            values &= ",@TxnDate"
                        End If
                        If dr.RefNumber = "" = False Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            columns &= ",RefNumber"
                            values &= ",@RefNumber"
                        End If
                        If dr.TotalAmount = "" = False Then
                            ' The amount is a decimal parameter. The column receives the parsed
                            ' number, not the original text.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            columns &= ",TotalAmount"
                            values &= ",@TotalAmount"
                        End If
                        If dr.CurrencyRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            columns &= ",CurrencyRef_ListID"
                            values &= ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            columns &= ",CurrencyRef_FullName"
                            values &= ",@CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate = "" = False Then
                            ' ExchangeRate and the home-currency total are optional on insert.
                            ' Leaving one out does not shift any other column, because each column
                            ' travels with its own value.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            columns &= ",ExchangeRate"
                            values &= ",@ExchangeRate"
                        End If
                        If dr.TotalAmountInHomeCurrency = "" = False Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            columns &= ",TotalAmountInHomeCurrency"
                            values &= ",@TotalAmountInHomeCurrency"
                        End If
                        If dr.PaymentMethodRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                            columns &= ",PaymentMethodRef_ListID"
                            values &= ",@PaymentMethodRef_ListID"
                        End If
                        If dr.PaymentMethodRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                            columns &= ",PaymentMethodRef_FullName"
                            values &= ",@PaymentMethodRef_FullName"
                        End If
                        If dr.Memo = "" = False Then
                            ' Unlike the update path, a blank Memo is left out of the insert
                            ' instead of being sent as DBNull.
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                            columns &= ",Memo"
                            values &= ",@Memo"
                        End If
                        If dr.DepositToAccountRef_ListID = "" = False Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dr.DepositToAccountRef_ListID)
                            columns &= ",DepositToAccountRef_ListID"
                            values &= ",@DepositToAccountRef_ListID"
                        End If
                        If dr.DepositToAccountRef_FullName = "" = False Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dr.DepositToAccountRef_FullName)
                            columns &= ",DepositToAccountRef_FullName"
                            values &= ",@DepositToAccountRef_FullName"
                        End If
                        If dr.UnusedPayment = "" = False Then
                            ' UnusedPayment and UnusedCredits are parsed the same way as on
                            ' update. The two paths store equal values for the same input.
                            .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(dr.UnusedPayment))
                            columns &= ",UnusedPayment"
                            values &= ",@UnusedPayment"
                        End If
                        If dr.UnusedCredits = "" = False Then
                            .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(dr.UnusedCredits))
                            columns &= ",UnusedCredits"
                            values &= ",@UnusedCredits"
                        End If

                        If dr.CCTII_CreditCardNumber = "" = False Then
                            ' On insert the card number is also kept as the raw text received.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            columns &= ",CCTII_CreditCardNumber"
                            values &= ",@CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth = "" = False Then
                            ' The month text is parsed to an integer, for example "07" to 7, as in
                            ' the update path.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dr.CCTII_ExpirationMonth))
                            columns &= ",CCTII_ExpirationMonth"
                            values &= ",@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear = "" = False Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dr.CCTII_ExpirationYear))
                            columns &= ",CCTII_ExpirationYear"
                            values &= ",@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard = "" = False Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            columns &= ",CCTII_NameOnCard"
                            values &= ",@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            columns &= ",CCTII_CreditCardAddress"
                            values &= ",@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            columns &= ",CCTII_CreditCardPostalCode"
                            values &= ",@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            columns &= ",CCTII_CommercialCardCode"
                            values &= ",@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode = "" = False Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            columns &= ",CCTII_TransactionMode"
                            values &= ",@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType = "" = False Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            columns &= ",CCTII_CreditCardTxnType"
                            values &= ",@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode = "" = False Then
                            ' The result fields use the same parsing as the update path. The types
                            ' bound to each column match whichever path runs.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dr.CCTRI_ResultCode))
                            columns &= ",CCTRI_ResultCode"
                            values &= ",@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            columns &= ",CCTRI_ResultMessage"
                            values &= ",@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            columns &= ",CCTRI_CreditCardTransID"
                            values &= ",@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            columns &= ",CCTRI_MerchantAccountNumber"
                            values &= ",@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            columns &= ",CCTRI_AuthorizationCode"
                            values &= ",@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            columns &= ",CCTRI_AVSStreet"
                            values &= ",@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            columns &= ",CCTRI_AVSZip"
                            values &= ",@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            columns &= ",CCTRI_CardSecurityCodeMatch"
                            values &= ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            columns &= ",CCTRI_ReconBatchID"
                            values &= ",@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dr.CCTRI_PaymentGroupingCode))
                            columns &= ",CCTRI_PaymentGroupingCode"
                            values &= ",@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            columns &= ",CCTRI_PaymentStatus"
                            values &= ",@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime = "" = False Then
                            ' The authorization time goes in as a DateTime, and the stamp below
                            ' goes in as an integer, the same as in the update.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            columns &= ",CCTRI_TxnAuthorizationTime"
                            values &= ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            columns &= ",CCTRI_TxnAuthorizationStamp"
                            values &= ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID = "" = False Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            columns &= ",CCTRI_ClientTransID"
                            values &= ",@CCTRI_ClientTransID"
                        End If

                        If dr.ExternalGUID = "" = False Then
                            ' ExternalGUID is added only when set, so the insert never puts an
                            ' empty string in that column.
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            columns &= ",ExternalGUID"
                            values &= ",@ExternalGUID"
                        End If
                        ' Custom fields are always listed on insert, with blank ones sent as
                        ' DBNull. This matches the update path, where blanks also become NULL.
                        If dr.CustomField1 = "" = False Then
                            ' The value is bound first and the column is named after the If. Both
                            ' branches therefore leave one parameter and one column per custom
                            ' field.
                            .Parameters.AddWithValue("@CustomField1", dr.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        columns &= ",CustomField1"
                        values &= ",@CustomField1"
                        If dr.CustomField2 = "" = False Then
                            .Parameters.AddWithValue("@CustomField2", dr.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        columns &= ",CustomField2"
                        values &= ",@CustomField2"
                        If dr.CustomField3 = "" = False Then
                            .Parameters.AddWithValue("@CustomField3", dr.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        columns &= ",CustomField3"
                        values &= ",@CustomField3"
                        If dr.CustomField4 = "" = False Then
                            .Parameters.AddWithValue("@CustomField4", dr.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        columns &= ",CustomField4"
                        values &= ",@CustomField4"
                        If dr.CustomField5 = "" = False Then
                            .Parameters.AddWithValue("@CustomField5", dr.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        columns &= ",CustomField5"
                        values &= ",@CustomField5"
                        If dr.CustomField6 = "" = False Then
                            .Parameters.AddWithValue("@CustomField6", dr.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        columns &= ",CustomField6"
                        values &= ",@CustomField6"
                        If dr.CustomField7 = "" = False Then
                            .Parameters.AddWithValue("@CustomField7", dr.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        columns &= ",CustomField7"
                        values &= ",@CustomField7"
                        If dr.CustomField8 = "" = False Then
                            .Parameters.AddWithValue("@CustomField8", dr.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        columns &= ",CustomField8"
                        values &= ",@CustomField8"
                        If dr.CustomField9 = "" = False Then
                            .Parameters.AddWithValue("@CustomField9", dr.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        columns &= ",CustomField9"
                        values &= ",@CustomField9"
                        If dr.CustomField10 = "" = False Then
                            .Parameters.AddWithValue("@CustomField10", dr.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        columns &= ",CustomField10"
                        values &= ",@CustomField10"
                        If dr.CustomField11 = "" = False Then
                            .Parameters.AddWithValue("@CustomField11", dr.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        columns &= ",CustomField11"
                        values &= ",@CustomField11"
                        If dr.CustomField12 = "" = False Then
                            .Parameters.AddWithValue("@CustomField12", dr.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        columns &= ",CustomField12"
                        values &= ",@CustomField12"
                        If dr.CustomField13 = "" = False Then
                            .Parameters.AddWithValue("@CustomField13", dr.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        columns &= ",CustomField13"
                        values &= ",@CustomField13"
                        If dr.CustomField14 = "" = False Then
                            .Parameters.AddWithValue("@CustomField14", dr.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        columns &= ",CustomField14"
                        values &= ",@CustomField14"
                        If dr.CustomField15 = "" = False Then
                            .Parameters.AddWithValue("@CustomField15", dr.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        columns &= ",CustomField15"
                        values &= ",@CustomField15"
                        ' A blank UserData leaves the column out of the insert. AddRecords and
                        ' ModRecords set UserData on the first parsed payment to gUserData before
                        ' calling SendResponseToDatabase.
                        If dr.UserData = "" = False Then
                            ' UserData is the last column, so values ends with ",@UserData"
                            ' whenever it is set.
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            columns &= ",UserData"
                            values &= ",@UserData"
                        End If

                        ' With only TxnID and TotalAmount set, the text reads "INSERT INTO
                        ' receivepayment ( TxnID,TotalAmount,CustomField1,...,CustomField15 )
                        ' VALUES ( @TxnID,@TotalAmount,@CustomField1,...,@CustomField15 )".
                        sqlquery &= columns & " ) VALUES ( " & values & " )"

                        ' The connection is attached only after both lists are complete, the same
                        ' as in the update path.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' The text assigned here is the same text the Catch logs if this insert
                        ' throws.
                        .CommandText = sqlquery
                    End With
                    ' This statement runs on its own. A failure throws into the Catch, and the
                    ' rows already written for earlier payments stay.
                    commandMySQL.ExecuteNonQuery()
                    ' On success the command is disposed here. On failure the Catch does it
                    ' instead.
                    commandMySQL.Dispose()
                    ' As with updates, a failed insert is not counted here.
                    gRowsAdded += 1
                End If

                ' Progress is rows added plus rows updated. This method never resets those
                ' counters, so they include anything counted before the call, and each failed
                ' payment adds nothing.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' This is added only when the write above did not throw. The second pass below
                ' still writes child rows for a payment whose own write failed.
                subRecNum += dr.appliedToTxnRetList.Count
            Catch ex As Exception
                ' Here sqlquery holds the text built up to the failure. A conversion error
                ' therefore shows a partly built statement, and a failure in the existence check
                ' shows an empty one.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                ' This passes an empty string as the last argument, where AddRecords, ModRecords
                ' and DeleteRecords pass gIDKEYUpdating.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                ' If the existence check threw, this is the count command, which its own Dispose
                ' never reached. Otherwise it is the update or insert command that was being built
                ' or run.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            End Try
        Next

        ' Child rows are written in a second pass, after every payment has been attempted. So a
        ' payment's applied-to rows only reach the database once all parent rows have been tried.
        If gSupportSubTablesPopulate = True Then
            ' The second pass walks the same list in the same order. A payment's position here
            ' matches its position in the first pass.
            For Each dr As ReceivePayment In _receivePaymentList
                ' Now do appliedToTxnRetList table
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' Each payment's child list has its own Try. A failure in one list leaves the
                    ' lists of later payments to be attempted.
                    Try
                        ' This is checked once per payment, not per row, so a list that has
                        ' started is written to the end before the next check.
                        If gCancel = True Then
                            ' A cancel here leaves every parent row written and stops child rows
                            ' for this payment and all later ones.
                            RaiseEvent CancelEvent()
                            ' Exit Sub ends the method, so neither loop produces any further
                            ' events.
                            Exit Sub
                        End If
                        ' Delete any unprocessed sub detail records from last run
                        DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)

                        ' The table name is announced before the status text. The matching
                        ' empty-name event comes only after this payment's rows have all been
                        ' written.
                        RaiseEvent ChildTableEvent("AppliedToTxnRet")
                        ' This status is raised once per payment that has applied-to rows, not
                        ' once per row.
                        RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                        ' recNum counts from 1 within this payment's list.
                        recNum = 0

                        ' Rows are inserted without any existence check, so whatever the delete
                        ' call above leaves for this TxnID stays beside the new rows.
                        For Each row As AppliedToTxnRet In dr.appliedToTxnRetList
                            ' recNum is incremented before the event, so the first row reports 1.
                            recNum += 1
                            ' With subRecNum at 6, as in the example above, the first payment's
                            ' two rows report 1 of 6 and 2 of 6.
                            RaiseEvent ChildRecordEvent(recNum, subRecNum)
                            ' Both lists are reset for each row, so every child INSERT is built
                            ' from scratch.
                            columns = ""
                            values = ""
                            ' Each applied-to row becomes its own single-row INSERT statement.
                            sqlquery = "INSERT INTO appliedtotxnret ( "

                            ' A new command is created for every row and disposed after it runs.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' Set values in the parameters
                                If row.TxnID = "" = False Then
                                    ' row.TxnID is the applied-to transaction's own TxnID, not
                                    ' dr.TxnID. AddRecords and DeleteRecords use that same key to
                                    ' delete linkedtxnret and setcredit rows.
                                    .Parameters.AddWithValue("@TxnID", row.TxnID)
                                    columns &= "TxnID"
                                    ' TxnID is the only child column written without a leading
                                    ' comma. If it is set, it is first in both lists.
                                    values &= "@TxnID"
                                End If
                                If row.TxnType = "" = False Then
                                    ' The transaction type is stored as the text received.
                                    .Parameters.AddWithValue("@TxnType", row.TxnType)
                                    columns &= ",TxnType"
                                    values &= ",@TxnType"
                                End If
                                If row.TxnDate = "" = False Then
                                    ' The child date is parsed with Convert.ToDateTime. Text it
                                    ' cannot read ends this payment's child list in the Catch.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(row.TxnDate))
                                    columns &= ",TxnDate"
                                    values &= ",@TxnDate"
                                End If
                                If row.RefNumber = "" = False Then
                                    .Parameters.AddWithValue("@RefNumber", row.RefNumber)
                                    columns &= ",RefNumber"
                                    values &= ",@RefNumber"
                                End If
                                If row.BalanceRemaining = "" = False Then
                                    ' The balance and credit amounts are decimals. A row sets only
                                    ' the ones that have values.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(row.BalanceRemaining))
                                    columns &= ",BalanceRemaining"
                                    values &= ",@BalanceRemaining"
                                End If
                                If row.CreditRemaining = "" = False Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(row.CreditRemaining))
                                    columns &= ",CreditRemaining"
                                    values &= ",@CreditRemaining"
                                End If
                                If row.CreditRemainingInHomeCurrency = "" = False Then
                                    ' The home-currency amounts follow the same optional rule.
                                    ' Each one is left out when its text is blank.
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(row.CreditRemainingInHomeCurrency))
                                    columns &= ",CreditRemainingInHomeCurrency"
                                    values &= ",@CreditRemainingInHomeCurrency"
                                End If
                                If row.RefundAmountInHomeCurrency = "" = False Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(row.RefundAmountInHomeCurrency))
                                    columns &= ",RefundAmountInHomeCurrency"
                                    values &= ",@RefundAmountInHomeCurrency"
                                End If
                                If row.Amount = "" = False Then
                                    ' Amount is the applied amount for this row. Like the other
                                    ' amounts, it is parsed with the current culture.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(row.Amount))
                                    columns &= ",Amount"
                                    values &= ",@Amount"
                                End If
                                If row.DiscountAmount = "" = False Then
                                    ' The discount amount and its account and class references are
                                    ' each optional. Each is added only when set.
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(row.DiscountAmount))
                                    columns &= ",DiscountAmount"
                                    values &= ",@DiscountAmount"
                                End If
                                If row.DiscountAccountRef_ListID = "" = False Then
                                    ' The discount account ListID and FullName are added
                                    ' independently, so a row can carry one without the other.
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", row.DiscountAccountRef_ListID)
                                    columns &= ",DiscountAccountRef_ListID"
                                    values &= ",@DiscountAccountRef_ListID"
                                End If
                                If row.DiscountAccountRef_FullName = "" = False Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", row.DiscountAccountRef_FullName)
                                    columns &= ",DiscountAccountRef_FullName"
                                    values &= ",@DiscountAccountRef_FullName"
                                End If
                                If row.DiscountClassRef_ListID = "" = False Then
                                    ' The discount class pair follows the same rule as the
                                    ' discount account pair.
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", row.DiscountClassRef_ListID)
                                    columns &= ",DiscountClassRef_ListID"
                                    values &= ",@DiscountClassRef_ListID"
                                End If
                                If row.DiscountClassRef_FullName = "" = False Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", row.DiscountClassRef_FullName)
                                    columns &= ",DiscountClassRef_FullName"
                                    values &= ",@DiscountClassRef_FullName"
                                End If

                                ' PARENT_IDKEY is taken from the row as it stands. This method
                                ' does not fill it from dr.TxnID.
                                If row.PARENT_IDKEY = "" = False Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", row.PARENT_IDKEY)
                                    columns &= ",PARENT_IDKEY"
                                    values &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a row without a sequence number. The test reads as
                                ' (SeqNum = -1) = False. The number is sent as text, and MySQL
                                ' converts it to the column's type.
                                If row.SeqNum = -1 = False Then
                                    ' SeqNum is bound as a string, unlike the parent's numeric
                                    ' fields, which are bound as Integer or Decimal values.
                                    .Parameters.AddWithValue("@SeqNum", row.SeqNum.ToString)
                                    columns &= ",SeqNum"
                                    values &= ",@SeqNum"
                                End If

                                ' With only TxnID, Amount and SeqNum set, the text reads "INSERT
                                ' INTO appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )".
                                sqlquery &= columns & " ) VALUES ( " & values & " )"
                                ' The child rows use the same connection as the parent rows, and
                                ' this method does not open or close it here either.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' CommandText is assigned only once the row's lists are complete.
                                ' A conversion that throws mid-row therefore never reaches the
                                ' database.
                                .CommandText = sqlquery
                            End With
                            ' Each row is its own statement, with no transaction around them. If
                            ' one throws, the rows before it stay, and the rest of this payment's
                            ' list is skipped because the Try surrounds the whole list.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is disposed after each row, so no command stays
                            ' undisposed between rows.
                            commandMySQL.Dispose()
                        Next

                        ' This is raised with an empty name once this payment's rows have all been
                        ' written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Here sqlquery holds the last statement built in this method. That is the
                        ' failing row's INSERT, or, when the delete call throws first, text left
                        ' over from earlier.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                        ' As in the first pass, NewError receives an empty string as its last
                        ' argument.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                        ' This disposes the command of the row that failed, or whatever command
                        ' the field held when the delete call threw.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                    End Try
                End If
            Next
        End If

    End Sub

#End Region

End Class
