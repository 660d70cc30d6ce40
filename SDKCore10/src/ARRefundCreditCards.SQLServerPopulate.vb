#Region "Imports"
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

#End Region

Partial Public Class ARRefundCreditCards
#Region "Inserts and updates SQL Server Tables"
    ''' <summary>
    ''' Writes each refund in two passes. First every parent row is updated or inserted. Then, for
    ''' every refund, its applied-to rows are rewritten. A refund that fails is logged and skipped,
    ''' and the loop moves on to the next one. This method does not open oConnSQL; every command
    ''' here runs on the connection as it is.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _aRRefundCreditCardList As System.Collections.Generic.List(Of ARRefundCreditCard))

        ' Holds only the existence-check SELECT. Its text is the same literal for every refund,
        ' and the TxnID travels as a parameter rather than being joined into the string.
        Dim sqlquery As String = ""
        ' Declared at method level, not inside the loops, because both Catch blocks read it after
        ' a failure. It holds whichever statement was built last: the parent UPDATE, the parent
        ' INSERT or a child INSERT.
        Dim sqlInsert As String = ""
        ' Collects the "@name" placeholders for an INSERT in the same order in which sqlField
        ' collects the column names. It is reset to "" before every parent insert and every child
        ' insert, so entries from an earlier row are not carried into the next statement.
        Dim sqlValues As String = ""
        ' Collects the column names for an INSERT. For a refund with only TxnID and Memo present,
        ' it ends as "TxnID,Memo" and sqlValues ends as "@TxnID,@Memo".
        Dim sqlField As String = ""
        ' resp is assigned only inside the existence check. Its starting 0 sends a refund down the
        ' insert path when that check is skipped.
        Dim resp As Object = 0

        ' Position of the current applied-to row within its refund, passed to ChildRecordEvent. It
        ' is set back to 0 for each refund in the second pass and is incremented before the event,
        ' so the first row of each refund reports 1.
        Dim iCount As Long
        ' Summed in the first pass after RecordEvent. A refund that fails before that point adds
        ' nothing here, though its children are still written in the second pass.
        Dim appliedToTxnTotal As Long = 0
        ' First pass: writes only the arrefundcreditcard row of each refund. The applied-to counts
        ' are summed here, so the second pass has a grand total to report progress against before
        ' it inserts any child row.
        For Each dr As ARRefundCreditCard In _aRRefundCreditCardList 'loop for db update/insert

            ' The Try wraps everything for one refund, from the cancel check to the count sum. A
            ' parse error, a conversion error or a database error therefore ends only that
            ' refund's parent write, and the loop continues with the next refund.
            Try
                ' Cancel is checked before each refund. Refunds already written stay written. Exit
                ' Sub also skips the whole child pass below, so no applied-to rows are rewritten
                ' in that run.
                If gCancel = True Then
                    ' Listeners get CancelEvent before the method returns. No StatusEvent or
                    ' RecordEvent is raised for the refund that was about to be written.
                    RaiseEvent CancelEvent()
                    ' Leaving from inside the Try does not enter the Catch, so a cancel is never
                    ' logged as an error or passed to NewError.
                    Exit Sub
                End If
                ' Raised once per refund, always with the same text.
                RaiseEvent StatusEvent("Sending to database: " & "ARRefundCreditCard")

                ' The condition reads only global settings, never a field of dr. When it is false
                ' no lookup runs, and resp keeps whatever it held before instead of being read for
                ' this TxnID.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    'Check for existence
                    sqlquery = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = @TxnID"
                    ' Passing oConnSQL to the constructor binds this command to the shared
                    ' connection. commandSQL is not declared in this method, so it is state held
                    ' outside it, and each step below replaces it with a new command.
                    commandSQL = New SqlClient.SqlCommand(sqlquery, oConnSQL)
                    ' A TxnID of Nothing is looked up as the empty string, so it can match only
                    ' rows stored with an empty TxnID.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    ' COUNT(*) always returns exactly one row, so resp holds a number after this
                    ' call.
                    resp = commandSQL.ExecuteScalar()
                End If

                ' A count of 1 or more takes the update path and 0 inserts. The UPDATE filters on
                ' TxnID alone, so duplicate TxnID rows in the table are all updated together.
                If resp > 0 Then
                    'UPDATE
                    sqlInsert = "UPDATE arrefundcreditcard Set "
                    ' A fresh command for each refund, so no parameter from the previous refund is
                    ' carried over.
                    commandSQL = New SqlClient.SqlCommand()
                    ' Every parameter added in this block must have a matching "@name" in
                    ' sqlInsert, and each "@name" must have a parameter, or SQL Server rejects the
                    ' statement. Each If below therefore adds both together. The always-written
                    ' columns instead bind in both branches and append their SET entry once.
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated opens the SET list without a leading comma, and every later
                        ' entry supplies its own. It must stay the first column added here. When it
                        ' is empty, the leading comma of the next entry is removed before the WHERE.
                        If dr.TimeCreated <> Nothing Then
                            ' Convert.ToDateTime passes a Date value through and parses text, so
                            ' the parameter is bound as a DateTime whichever form the property
                            ' holds. Text that cannot be parsed throws, and the refund goes to the
                            ' Catch with no statement run.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' Example: with TimeCreated and TimeModified both present, the text so
                            ' far is "UPDATE arrefundcreditcard Set
                            ' TimeCreated=@TimeCreated,TimeModified=@TimeModified".
                            sqlInsert = sqlInsert & "TimeCreated=@TimeCreated"
                        End If
                        ' For a String property, VB's <> Nothing is also false for "", so empty
                        ' text counts as absent in this check and in every later <> Nothing check.
                        ' An absent TimeModified leaves the stored value unchanged.
                        If dr.TimeModified <> Nothing Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlInsert = sqlInsert & ",TimeModified=@TimeModified"
                        End If
                        ' AddWithValue takes the SQL type from the runtime type of the value, so
                        ' EditSequence is sent as whatever type the property holds, with no
                        ' conversion here.
                        If dr.EditSequence <> Nothing Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlInsert = sqlInsert & ",EditSequence=@EditSequence"
                        End If
                        ' TxnNumber is the first of several text values parsed to Int32 before
                        ' binding. The same parse, and the same failure sending the refund to the
                        ' Catch, apply to the expiration month and year, result code, grouping
                        ' code and authorization stamp below.
                        If dr.TxnNumber <> Nothing Then
                            ' Int32.Parse throws on non-numeric text and on values outside the
                            ' Int32 range. The exception sends the whole refund to the Catch below
                            ' before its statement runs.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sqlInsert = sqlInsert & ",TxnNumber=@TxnNumber"
                        End If
                        ' From here on, the reference, address, RefNumber, Memo and currency
                        ' columns are always written, and a missing value is sent as NULL,
                        ' clearing what was stored. Dates, numbers, card fields, ExternalGUID and
                        ' UserData are written only when present, so a missing value keeps the
                        ' stored one.
                        If dr.CustomerRef_ListID <> Nothing Then
                            ' A String passed to AddWithValue is sent as NVarChar, sized from the
                            ' value itself.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is needed because a SqlParameter whose value is
                            ' Nothing counts as not supplied and the statement fails. DBNull sends
                            ' SQL NULL.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If


                        ' This SET entry sits outside the If, so the column is written whichever
                        ' branch bound the parameter.
                        sqlInsert = sqlInsert & ",CustomerRef_ListID=@CustomerRef_ListID"
                        ' The ListID and FullName of a reference are checked separately. A refund
                        ' that carries only the ListID stores it and sets the FullName column to
                        ' NULL, and the reverse happens when only the FullName is present.
                        If dr.CustomerRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' Example: a refund arriving with RefundFromAccountRef_ListID set and
                        ' FullName absent updates the row to that ListID and a NULL FullName,
                        ' whatever FullName was stored before.
                        If dr.RefundFromAccountRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",RefundFromAccountRef_ListID=@RefundFromAccountRef_ListID"
                        If dr.RefundFromAccountRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",RefundFromAccountRef_FullName=@RefundFromAccountRef_FullName"
                        ' With the customer and refund-from pairs, these two AR account columns
                        ' bring to six the reference columns replaced on every update. The payment
                        ' method and currency pairs below add four more.
                        If dr.ARAccountRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If dr.ARAccountRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        ' TxnDate is written only when present, unlike RefNumber just below. An
                        ' update with no date keeps the stored TxnDate, while an update with no
                        ' RefNumber sets RefNumber to NULL.
                        If dr.TxnDate <> Nothing Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlInsert = sqlInsert & ",TxnDate=@TxnDate"
                        End If
                        ' Example: a refund whose RefNumber is absent or "" binds DBNull here, so
                        ' the stored reference number is cleared on update.
                        If dr.RefNumber <> Nothing Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",RefNumber=@RefNumber"
                        ' An update with TotalAmount absent keeps the stored amount, while the
                        ' address columns that follow are still rewritten for the same refund.
                        If dr.TotalAmount <> Nothing Then
                            ' When given text, Convert.ToDecimal and Convert.ToDateTime parse it
                            ' with the current culture. The same string can parse differently, or
                            ' fail, on machines with other regional settings.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            sqlInsert = sqlInsert & ",TotalAmount=@TotalAmount"
                        End If
                        ' Example: a stored address with Addr3 set, updated from a refund whose
                        ' Addr3 is absent, ends with Address_Addr3 NULL. Each of the ten address
                        ' columns from Addr1 to Note is bound in both branches.
                        If dr.Address_Addr1 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Addr1=@Address_Addr1"
                        If dr.Address_Addr2 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Addr2=@Address_Addr2"
                        If dr.Address_Addr3 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Addr3=@Address_Addr3"
                        If dr.Address_Addr4 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Addr4=@Address_Addr4"
                        If dr.Address_Addr5 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Addr5=@Address_Addr5"
                        If dr.Address_City <> Nothing Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_City=@Address_City"
                        If dr.Address_State <> Nothing Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_State=@Address_State"
                        If dr.Address_PostalCode <> Nothing Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_PostalCode=@Address_PostalCode"
                        If dr.Address_Country <> Nothing Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Country=@Address_Country"
                        If dr.Address_Note <> Nothing Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Address_Note=@Address_Note"
                        ' The payment method pair follows the always-written rule. A refund that
                        ' lost its payment method clears both columns on update instead of keeping
                        ' the old ones.
                        If dr.PaymentMethodRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If dr.PaymentMethodRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        ' Memo is the last always-written column before the card fields. From
                        ' CCTII_CreditCardNumber through ExchangeRate, each column below is
                        ' written only when present.
                        If dr.Memo <> Nothing Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",Memo=@Memo"
                        ' A card field missing from the refund keeps its stored value on update.
                        ' After several updates, one row can therefore hold card details that came
                        ' from different writes.
                        If dr.CCTII_CreditCardNumber <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", (dr.CCTII_CreditCardNumber))
                            sqlInsert = sqlInsert & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        ' Example: "07" parses to 7, so a leading zero in the month text is not
                        ' stored.
                        If dr.CCTII_ExpirationMonth <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(dr.CCTII_ExpirationMonth))
                            sqlInsert = sqlInsert & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        ' Text with surrounding spaces still parses, while text such as "2025.0"
                        ' with a decimal point throws and sends the refund to the Catch.
                        If dr.CCTII_ExpirationYear <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(dr.CCTII_ExpirationYear))
                            sqlInsert = sqlInsert & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        ' NameOnCard and the other card text fields are bound as given, with no
                        ' trimming or length check in this method.
                        If dr.CCTII_NameOnCard <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", (dr.CCTII_NameOnCard))
                            sqlInsert = sqlInsert & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", (dr.CCTII_CreditCardAddress))
                            sqlInsert = sqlInsert & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", (dr.CCTII_CreditCardPostalCode))
                            sqlInsert = sqlInsert & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", (dr.CCTII_CommercialCardCode))
                            sqlInsert = sqlInsert & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", (dr.CCTII_TransactionMode))
                            sqlInsert = sqlInsert & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", (dr.CCTII_CreditCardTxnType))
                            sqlInsert = sqlInsert & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        ' Int32.Parse accepts a leading sign, so a result code of "-1" is stored
                        ' as -1 rather than being rejected.
                        If dr.CCTRI_ResultCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(dr.CCTRI_ResultCode))
                            sqlInsert = sqlInsert & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        ' The parentheses around the property only group the expression. The value
                        ' is bound unchanged, the same as fields written without them.
                        If dr.CCTRI_ResultMessage <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", (dr.CCTRI_ResultMessage))
                            sqlInsert = sqlInsert & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", (dr.CCTRI_CreditCardTransID))
                            sqlInsert = sqlInsert & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", (dr.CCTRI_MerchantAccountNumber))
                            sqlInsert = sqlInsert & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", (dr.CCTRI_AuthorizationCode))
                            sqlInsert = sqlInsert & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", (dr.CCTRI_AVSStreet))
                            sqlInsert = sqlInsert & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", (dr.CCTRI_AVSZip))
                            sqlInsert = sqlInsert & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", (dr.CCTRI_CardSecurityCodeMatch))
                            sqlInsert = sqlInsert & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", (dr.CCTRI_ReconBatchID))
                            sqlInsert = sqlInsert & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        ' The grouping code is parsed like the other integer fields. An empty
                        ' string never reaches the parse, because "" already fails the <> Nothing
                        ' check for a String property.
                        If dr.CCTRI_PaymentGroupingCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(dr.CCTRI_PaymentGroupingCode))
                            sqlInsert = sqlInsert & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", (dr.CCTRI_PaymentStatus))
                            sqlInsert = sqlInsert & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        ' The authorization time goes through Convert.ToDateTime, the same as
                        ' TimeCreated and TxnDate, so text that cannot be read as a date fails the
                        ' whole refund.
                        If dr.CCTRI_TxnAuthorizationTime <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sqlInsert = sqlInsert & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        ' Example: "1234567890" parses. "3000000000" is above 2147483647, so it
                        ' throws and the refund goes to the Catch before its statement runs.
                        If dr.CCTRI_TxnAuthorizationStamp <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sqlInsert = sqlInsert & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", (dr.CCTRI_ClientTransID))
                            sqlInsert = sqlInsert & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' Both home-currency figures are in the only-when-present group, so an
                        ' update from a refund without them keeps the stored amounts.
                        If dr.TotalAmountInHomeCurrency <> Nothing Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sqlInsert = sqlInsert & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' ExchangeRate is bound as a Decimal. A Decimal property passes through
                        ' Convert.ToDecimal unchanged, and text is parsed.
                        If dr.ExchangeRate <> Nothing Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sqlInsert = sqlInsert & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' The currency pair is the last always-written group. Absent values bind
                        ' DBNull and clear the stored currency reference on update.
                        If dr.CurrencyRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If


                        sqlInsert = sqlInsert & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExternalGUID is bound as given and is kept when absent. The method does
                        ' not check its format.
                        If dr.ExternalGUID <> Nothing Then
                            .Parameters.AddWithValue("@ExternalGUID", (dr.ExternalGUID))
                            sqlInsert = sqlInsert & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData is bound whenever present. Unlike the existence check, this
                        ' write does not depend on gSupportUserDataField.
                        If dr.UserData <> Nothing Then
                            .Parameters.AddWithValue("@UserData", (dr.UserData))
                            sqlInsert = sqlInsert & ",UserData=@UserData"
                        End If
                        ' Example: TimeCreated absent and TimeModified present gives "UPDATE
                        ' arrefundcreditcard Set ,TimeModified=@TimeModified", and this Replace
                        ' turns it into "UPDATE arrefundcreditcard Set
                        ' TimeModified=@TimeModified". The search text must match the opening
                        ' string exactly, including "Set" and its spacing.
                        sqlInsert = sqlInsert.Replace("UPDATE arrefundcreditcard Set ,", "UPDATE arrefundcreditcard Set ")

                        'WHERE
                        If dr.TxnID <> Nothing Then
                            ' TxnID appears only in the WHERE clause, never in the SET list, so an
                            ' update does not rewrite the key itself.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            ' The leading space keeps WHERE apart from the last SET entry, for
                            ' example "...CurrencyRef_FullName=@CurrencyRef_FullName WHERE
                            ' TxnID=@TxnID".
                            sqlInsert = sqlInsert & " WHERE TxnID=@TxnID"
                        End If

                        ' The command on this path was created without a connection, so it is
                        ' attached here, after every parameter is bound and before the text is
                        ' set.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' CommandText is taken from sqlInsert at this point. Any change to
                        ' sqlInsert after this line would not reach the command.
                        .CommandText = sqlInsert
                    End With
                    ' Counted once ExecuteNonQuery returns, even when the statement matched no
                    ' row.
                    commandSQL.ExecuteNonQuery()
                    ' gRowsUpdated is state outside this method. It is added to gRowsAdded for
                    ' RecordEvent, and the row count returned by ExecuteNonQuery is not read.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    'INSERT
                    sqlField = ""
                    ' Both builders restart empty for each refund. Without this reset, the
                    ' previous refund's columns would be placed in front of this one's.
                    sqlValues = ""
                    sqlInsert = "INSERT INTO arrefundcreditcard ( "
                    ' On insert, a column with no value is left out of both lists, so it takes the
                    ' table's default or NULL. The update path instead sends NULL explicitly for
                    ' the always-written columns.
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID opens both the column list and the values list without a comma,
                        ' and every later column adds its own. It must stay the first column added
                        ' here.
                        If dr.TxnID <> Nothing Then
                            ' When TxnID is absent, the first entry added begins with a comma, for
                            ' example "( ,TimeCreated ) VALUES ( ,@TimeCreated )". SQL Server
                            ' rejects that statement, and the refund ends in the Catch.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sqlField = sqlField & ("TxnID")
                            sqlValues = sqlValues & ("@TxnID")
                        End If
                        If dr.TimeCreated <> Nothing Then
                            ' On insert, TimeCreated gets the same DateTime conversion as on
                            ' update. Only the way the text is assembled differs.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sqlField = sqlField & (",TimeCreated")
                            sqlValues = sqlValues & (",@TimeCreated")
                        End If
                        If dr.TimeModified <> Nothing Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sqlField = sqlField & (",TimeModified")
                            sqlValues = sqlValues & (",@TimeModified")
                        End If
                        If dr.EditSequence <> Nothing Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sqlField = sqlField & (",EditSequence")
                            sqlValues = sqlValues & (",@EditSequence")
                        End If
                        ' The same Int32.Parse as on the update path. A TxnNumber that fails to
                        ' parse stops the insert before any statement is sent.
                        If dr.TxnNumber <> Nothing Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sqlField = sqlField & (",TxnNumber")
                            sqlValues = sqlValues & (",@TxnNumber")
                        End If
                        ' Example: a refund with CustomerRef_ListID present and FullName absent
                        ' inserts only CustomerRef_ListID. The FullName column is left to the
                        ' table, not sent as NULL as the update path would.
                        If dr.CustomerRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            sqlField = sqlField & (",CustomerRef_ListID")
                            sqlValues = sqlValues & (",@CustomerRef_ListID")
                        End If
                        If dr.CustomerRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            sqlField = sqlField & (",CustomerRef_FullName")
                            sqlValues = sqlValues & (",@CustomerRef_FullName")
                        End If
                        If dr.RefundFromAccountRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID)
                            sqlField = sqlField & (",RefundFromAccountRef_ListID")
                            sqlValues = sqlValues & (",@RefundFromAccountRef_ListID")
                        End If
                        If dr.RefundFromAccountRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName)
                            sqlField = sqlField & (",RefundFromAccountRef_FullName")
                            sqlValues = sqlValues & (",@RefundFromAccountRef_FullName")
                        End If
                        If dr.ARAccountRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            sqlField = sqlField & (",ARAccountRef_ListID")
                            sqlValues = sqlValues & (",@ARAccountRef_ListID")
                        End If
                        If dr.ARAccountRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            sqlField = sqlField & (",ARAccountRef_FullName")
                            sqlValues = sqlValues & (",@ARAccountRef_FullName")
                        End If
                        If dr.TxnDate <> Nothing Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sqlField = sqlField & (",TxnDate")
                            sqlValues = sqlValues & (",@TxnDate")
                        End If
                        If dr.RefNumber <> Nothing Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sqlField = sqlField & (",RefNumber")
                            sqlValues = sqlValues & (",@RefNumber")
                        End If
                        If dr.TotalAmount <> Nothing Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            sqlField = sqlField & (",TotalAmount")
                            sqlValues = sqlValues & (",@TotalAmount")
                        End If
                        If dr.Address_Addr1 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            sqlField = sqlField & (",Address_Addr1")
                            sqlValues = sqlValues & (",@Address_Addr1")
                        End If
                        If dr.Address_Addr2 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            sqlField = sqlField & (",Address_Addr2")
                            sqlValues = sqlValues & (",@Address_Addr2")
                        End If
                        If dr.Address_Addr3 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            sqlField = sqlField & (",Address_Addr3")
                            sqlValues = sqlValues & (",@Address_Addr3")
                        End If
                        If dr.Address_Addr4 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            sqlField = sqlField & (",Address_Addr4")
                            sqlValues = sqlValues & (",@Address_Addr4")
                        End If
                        If dr.Address_Addr5 <> Nothing Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            sqlField = sqlField & (",Address_Addr5")
                            sqlValues = sqlValues & (",@Address_Addr5")
                        End If
                        If dr.Address_City <> Nothing Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            sqlField = sqlField & (",Address_City")
                            sqlValues = sqlValues & (",@Address_City")
                        End If
                        If dr.Address_State <> Nothing Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            sqlField = sqlField & (",Address_State")
                            sqlValues = sqlValues & (",@Address_State")
                        End If
                        If dr.Address_PostalCode <> Nothing Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            sqlField = sqlField & (",Address_PostalCode")
                            sqlValues = sqlValues & (",@Address_PostalCode")
                        End If
                        If dr.Address_Country <> Nothing Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            sqlField = sqlField & (",Address_Country")
                            sqlValues = sqlValues & (",@Address_Country")
                        End If
                        If dr.Address_Note <> Nothing Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            sqlField = sqlField & (",Address_Note")
                            sqlValues = sqlValues & (",@Address_Note")
                        End If
                        If dr.PaymentMethodRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                            sqlField = sqlField & (",PaymentMethodRef_ListID")
                            sqlValues = sqlValues & (",@PaymentMethodRef_ListID")
                        End If
                        If dr.PaymentMethodRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                            sqlField = sqlField & (",PaymentMethodRef_FullName")
                            sqlValues = sqlValues & (",@PaymentMethodRef_FullName")
                        End If
                        If dr.Memo <> Nothing Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                            sqlField = sqlField & (",Memo")
                            sqlValues = sqlValues & (",@Memo")
                        End If
                        ' The card number is inserted exactly as the property holds it. No masking
                        ' or formatting takes place in this method.
                        If dr.CCTII_CreditCardNumber <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", (dr.CCTII_CreditCardNumber))
                            sqlField = sqlField & (",CCTII_CreditCardNumber")
                            sqlValues = sqlValues & (",@CCTII_CreditCardNumber")
                        End If
                        If dr.CCTII_ExpirationMonth <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(dr.CCTII_ExpirationMonth))
                            sqlField = sqlField & (",CCTII_ExpirationMonth")
                            sqlValues = sqlValues & (",@CCTII_ExpirationMonth")
                        End If
                        If dr.CCTII_ExpirationYear <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(dr.CCTII_ExpirationYear))
                            sqlField = sqlField & (",CCTII_ExpirationYear")
                            sqlValues = sqlValues & (",@CCTII_ExpirationYear")
                        End If
                        If dr.CCTII_NameOnCard <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", (dr.CCTII_NameOnCard))
                            sqlField = sqlField & (",CCTII_NameOnCard")
                            sqlValues = sqlValues & (",@CCTII_NameOnCard")
                        End If
                        If dr.CCTII_CreditCardAddress <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", (dr.CCTII_CreditCardAddress))
                            sqlField = sqlField & (",CCTII_CreditCardAddress")
                            sqlValues = sqlValues & (",@CCTII_CreditCardAddress")
                        End If
                        If dr.CCTII_CreditCardPostalCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", (dr.CCTII_CreditCardPostalCode))
                            sqlField = sqlField & (",CCTII_CreditCardPostalCode")
                            sqlValues = sqlValues & (",@CCTII_CreditCardPostalCode")
                        End If
                        If dr.CCTII_CommercialCardCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", (dr.CCTII_CommercialCardCode))
                            sqlField = sqlField & (",CCTII_CommercialCardCode")
                            sqlValues = sqlValues & (",@CCTII_CommercialCardCode")
                        End If
                        If dr.CCTII_TransactionMode <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", (dr.CCTII_TransactionMode))
                            sqlField = sqlField & (",CCTII_TransactionMode")
                            sqlValues = sqlValues & (",@CCTII_TransactionMode")
                        End If
                        If dr.CCTII_CreditCardTxnType <> Nothing Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", (dr.CCTII_CreditCardTxnType))
                            sqlField = sqlField & (",CCTII_CreditCardTxnType")
                            sqlValues = sqlValues & (",@CCTII_CreditCardTxnType")
                        End If
                        If dr.CCTRI_ResultCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(dr.CCTRI_ResultCode))
                            sqlField = sqlField & (",CCTRI_ResultCode")
                            sqlValues = sqlValues & (",@CCTRI_ResultCode")
                        End If
                        If dr.CCTRI_ResultMessage <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", (dr.CCTRI_ResultMessage))
                            sqlField = sqlField & (",CCTRI_ResultMessage")
                            sqlValues = sqlValues & (",@CCTRI_ResultMessage")
                        End If
                        If dr.CCTRI_CreditCardTransID <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", (dr.CCTRI_CreditCardTransID))
                            sqlField = sqlField & (",CCTRI_CreditCardTransID")
                            sqlValues = sqlValues & (",@CCTRI_CreditCardTransID")
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", (dr.CCTRI_MerchantAccountNumber))
                            sqlField = sqlField & (",CCTRI_MerchantAccountNumber")
                            sqlValues = sqlValues & (",@CCTRI_MerchantAccountNumber")
                        End If
                        If dr.CCTRI_AuthorizationCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", (dr.CCTRI_AuthorizationCode))
                            sqlField = sqlField & (",CCTRI_AuthorizationCode")
                            sqlValues = sqlValues & (",@CCTRI_AuthorizationCode")
                        End If
                        If dr.CCTRI_AVSStreet <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", (dr.CCTRI_AVSStreet))
                            sqlField = sqlField & (",CCTRI_AVSStreet")
                            sqlValues = sqlValues & (",@CCTRI_AVSStreet")
                        End If
                        If dr.CCTRI_AVSZip <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", (dr.CCTRI_AVSZip))
                            sqlField = sqlField & (",CCTRI_AVSZip")
                            sqlValues = sqlValues & (",@CCTRI_AVSZip")
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", (dr.CCTRI_CardSecurityCodeMatch))
                            sqlField = sqlField & (",CCTRI_CardSecurityCodeMatch")
                            sqlValues = sqlValues & (",@CCTRI_CardSecurityCodeMatch")
                        End If
                        If dr.CCTRI_ReconBatchID <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", (dr.CCTRI_ReconBatchID))
                            sqlField = sqlField & (",CCTRI_ReconBatchID")
                            sqlValues = sqlValues & (",@CCTRI_ReconBatchID")
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(dr.CCTRI_PaymentGroupingCode))
                            sqlField = sqlField & (",CCTRI_PaymentGroupingCode")
                            sqlValues = sqlValues & (",@CCTRI_PaymentGroupingCode")
                        End If
                        If dr.CCTRI_PaymentStatus <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", (dr.CCTRI_PaymentStatus))
                            sqlField = sqlField & (",CCTRI_PaymentStatus")
                            sqlValues = sqlValues & (",@CCTRI_PaymentStatus")
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sqlField = sqlField & (",CCTRI_TxnAuthorizationTime")
                            sqlValues = sqlValues & (",@CCTRI_TxnAuthorizationTime")
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sqlField = sqlField & (",CCTRI_TxnAuthorizationStamp")
                            sqlValues = sqlValues & (",@CCTRI_TxnAuthorizationStamp")
                        End If
                        If dr.CCTRI_ClientTransID <> Nothing Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", (dr.CCTRI_ClientTransID))
                            sqlField = sqlField & (",CCTRI_ClientTransID")
                            sqlValues = sqlValues & (",@CCTRI_ClientTransID")
                        End If
                        If dr.TotalAmountInHomeCurrency <> Nothing Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sqlField = sqlField & (",TotalAmountInHomeCurrency")
                            sqlValues = sqlValues & (",@TotalAmountInHomeCurrency")
                        End If
                        If dr.ExchangeRate <> Nothing Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sqlField = sqlField & (",ExchangeRate")
                            sqlValues = sqlValues & (",@ExchangeRate")
                        End If
                        If dr.CurrencyRef_ListID <> Nothing Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            sqlField = sqlField & (",CurrencyRef_ListID")
                            sqlValues = sqlValues & (",@CurrencyRef_ListID")
                        End If
                        If dr.CurrencyRef_FullName <> Nothing Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            sqlField = sqlField & (",CurrencyRef_FullName")
                            sqlValues = sqlValues & (",@CurrencyRef_FullName")
                        End If
                        ' The update path wraps this value in parentheses and this one does not,
                        ' but the bound value is the same.
                        If dr.ExternalGUID <> Nothing Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sqlField = sqlField & (",ExternalGUID")
                            sqlValues = sqlValues & (",@ExternalGUID")
                        End If
                        If dr.UserData <> Nothing Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sqlField = sqlField & (",UserData")
                            sqlValues = sqlValues & (",@UserData")
                        End If


                        ' The column list and the values list gain one entry each per bound
                        ' parameter, so their order and count always match.
                        sqlInsert = sqlInsert & sqlField & " ) VALUES ( " & sqlValues & " )"
                        ' As on the update path, the connection is attached only after all
                        ' parameters are bound.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With
                    ' When every value is absent, the text becomes "INSERT INTO arrefundcreditcard
                    ' (  ) VALUES (  )". SQL Server rejects it, so the refund goes to the Catch
                    ' and gRowsAdded is not incremented.
                    commandSQL.ExecuteNonQuery()
                    ' Counted only after ExecuteNonQuery returns without throwing, so a failed
                    ' insert adds nothing here.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress counts only refunds written without error, so after failures it stops
                ' short of gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                '********************************************************************SubTables**********************************************************************************
                '********************************************************************SubTables**********************************************************************************
                '********************************************************************SubTables**********************************************************************************
                '********************************************************************SubTables**********************************************************************************

                appliedToTxnTotal += dr.appliedToTxnRetList.Count
            Catch ex As Exception
                ' sqlInsert is reassigned only when the update or insert path starts. An error in
                ' the existence check therefore logs the statement text left over from the
                ' previous refund.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & dr.TxnID & ". " & sqlInsert & " " & ex.Message, gMyName, False)
                ' NewError gets TableNameQB, a member not declared in this method, together with
                ' the refund's TxnID. When TxnID is Nothing, VB's & concatenation in the log line
                ' above treats it as empty text.
                NewError(TableNameQB, "Populating Sql server", ex.Message, dr.TxnID)
            End Try
        Next

        ' Second pass, started only after every refund's parent write has been tried. When a
        ' parent write succeeded, its row already exists before any of its applied-to rows is
        ' inserted.
        For Each dr As ARRefundCreditCard In _aRRefundCreditCardList 'loop for AppliedToTxnRetList
            ' The flag is read once per refund inside the loop. When it is false, the loop visits
            ' each refund and writes nothing.
            If gSupportSubTablesPopulate Then
                ' A refund with an empty applied-to list is skipped entirely, so any child rows
                ' already stored for it are left in place. This pass also runs for refunds whose
                ' parent write failed in the first pass.
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' Cancel is checked once per refund here, not per child row. Once the delete
                    ' has run, all of that refund's children are attempted.
                    If gCancel = True Then
                        ' At this point all parent rows have been written, and the applied-to rows
                        ' of earlier refunds are in place. This refund and the ones after it keep
                        ' whatever child rows were stored before.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Called with the parent TxnID before any child insert for this refund. The
                    ' inserts below add rows without checking for existing ones.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' This call sits outside any Try in this method. An exception from it leaves
                    ' SQLServerPopulate, and the remaining refunds get no child rows in this run.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    ' This status text repeats for each refund that has applied-to rows.
                    RaiseEvent StatusEvent("Sending to database: " & "AppliedToTxnRet")
                    iCount = 0
                    ' Each child row has its own Try, so one failing row is logged and the rest
                    ' are still inserted. The delete above is not undone when a row fails.
                    For Each s As AppliedToTxnRet In dr.appliedToTxnRetList
                        ' Each child row has its own Try, inside the refund loop, which has none.
                        ' A child failure is handled here, and the outer loop continues.
                        Try
                            ' Example: two refunds with 3 and 2 applied-to rows give a total of 5.
                            ' Events report 1/5, 2/5, 3/5 for the first refund, then 1/5, 2/5 for
                            ' the second.
                            iCount += 1
                            ' iCount restarts at 1 for every refund.
                            RaiseEvent ChildRecordEvent(iCount, appliedToTxnTotal)
                            ' Reset for each child row, so one row's columns never leak into the
                            ' next statement.
                            sqlField = ""
                            sqlValues = ""
                            sqlInsert = "INSERT INTO appliedtotxnret ( "
                            ' A new command for each child row, so no parameter from the previous
                            ' row, or from the parent statements, is still bound.
                            commandSQL = New SqlClient.SqlCommand()
                            With commandSQL
                                .Parameters.Clear()
                                ' Starts both lists without a comma, so it must stay the first
                                ' column added for a child row.
                                If s.TxnID <> Nothing Then
                                    ' s.TxnID is the applied-to transaction's own ID, not the
                                    ' refund's. The delete above used dr.TxnID instead.
                                    .Parameters.AddWithValue("@TxnID", s.TxnID)
                                    sqlField = sqlField & ("TxnID")
                                    sqlValues = sqlValues & ("@TxnID")
                                End If
                                ' TxnType is bound as given. It must stay after TxnID so that its
                                ' leading comma follows an existing entry.
                                If s.TxnType <> Nothing Then
                                    .Parameters.AddWithValue("@TxnType", s.TxnType)
                                    sqlField = sqlField & (",TxnType")
                                    sqlValues = sqlValues & (",@TxnType")
                                End If
                                ' The child's date is converted like the parent's TxnDate, and
                                ' unreadable text fails only this child row.
                                If s.TxnDate <> Nothing Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(s.TxnDate))
                                    sqlField = sqlField & (",TxnDate")
                                    sqlValues = sqlValues & (",@TxnDate")
                                End If
                                If s.RefNumber <> Nothing Then
                                    .Parameters.AddWithValue("@RefNumber", s.RefNumber)
                                    sqlField = sqlField & (",RefNumber")
                                    sqlValues = sqlValues & (",@RefNumber")
                                End If
                                ' The child money columns from BalanceRemaining through
                                ' DiscountAmount all go through Convert.ToDecimal. Text that
                                ' cannot be read as a number fails just this child row, and its
                                ' siblings are still inserted.
                                If s.BalanceRemaining <> Nothing Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(s.BalanceRemaining))
                                    sqlField = sqlField & (",BalanceRemaining")
                                    sqlValues = sqlValues & (",@BalanceRemaining")
                                End If
                                If s.CreditRemaining <> Nothing Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(s.CreditRemaining))
                                    sqlField = sqlField & (",CreditRemaining")
                                    sqlValues = sqlValues & (",@CreditRemaining")
                                End If
                                If s.CreditRemainingInHomeCurrency <> Nothing Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(s.CreditRemainingInHomeCurrency))
                                    sqlField = sqlField & (",CreditRemainingInHomeCurrency")
                                    sqlValues = sqlValues & (",@CreditRemainingInHomeCurrency")
                                End If
                                If s.RefundAmountInHomeCurrency <> Nothing Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(s.RefundAmountInHomeCurrency))
                                    sqlField = sqlField & (",RefundAmountInHomeCurrency")
                                    sqlValues = sqlValues & (",@RefundAmountInHomeCurrency")
                                End If
                                If s.Amount <> Nothing Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(s.Amount))
                                    sqlField = sqlField & (",Amount")
                                    sqlValues = sqlValues & (",@Amount")
                                End If
                                If s.DiscountAmount <> Nothing Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(s.DiscountAmount))
                                    sqlField = sqlField & (",DiscountAmount")
                                    sqlValues = sqlValues & (",@DiscountAmount")
                                End If
                                ' The discount account and class references are inserted only when
                                ' present. A child with neither leaves all four columns to the
                                ' table.
                                If s.DiscountAccountRef_ListID <> Nothing Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", s.DiscountAccountRef_ListID)
                                    sqlField = sqlField & (",DiscountAccountRef_ListID")
                                    sqlValues = sqlValues & (",@DiscountAccountRef_ListID")
                                End If
                                If s.DiscountAccountRef_FullName <> Nothing Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", s.DiscountAccountRef_FullName)
                                    sqlField = sqlField & (",DiscountAccountRef_FullName")
                                    sqlValues = sqlValues & (",@DiscountAccountRef_FullName")
                                End If
                                If s.DiscountClassRef_ListID <> Nothing Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", s.DiscountClassRef_ListID)
                                    sqlField = sqlField & (",DiscountClassRef_ListID")
                                    sqlValues = sqlValues & (",@DiscountClassRef_ListID")
                                End If
                                If s.DiscountClassRef_FullName <> Nothing Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", s.DiscountClassRef_FullName)
                                    sqlField = sqlField & (",DiscountClassRef_FullName")
                                    sqlValues = sqlValues & (",@DiscountClassRef_FullName")
                                End If
                                ' PARENT_IDKEY is taken from the child object as it stands. This
                                ' method does not set it from dr.TxnID.
                                If s.PARENT_IDKEY <> Nothing Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", s.PARENT_IDKEY)
                                    sqlField = sqlField & (",PARENT_IDKEY")
                                    sqlValues = sqlValues & (",@PARENT_IDKEY")
                                End If
                                ' Example: SeqNum 0 is bound as "0" and inserted. SeqNum -1 leaves
                                ' the column out of both lists.
                                If s.SeqNum <> -1 Then 'zero could be the seq number
                                    ' SeqNum is bound as text, and SQL Server converts it to the
                                    ' column type on insert.
                                    .Parameters.AddWithValue("@SeqNum", s.SeqNum.ToString)
                                    sqlField = sqlField & (",SeqNum")
                                    sqlValues = sqlValues & (",@SeqNum")
                                End If

                                ' Example: a child with TxnID, Amount and SeqNum 0 gives "INSERT
                                ' INTO appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )".
                                sqlInsert = sqlInsert & sqlField & " ) VALUES ( " & sqlValues & " )"
                                ' The connection is attached after the parameters are bound, as in
                                ' the parent paths.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlInsert
                            End With
                            ' No counter is incremented for child rows. gRowsAdded and
                            ' gRowsUpdated count parent rows only.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Logs the child row's own TxnID, not the refund's.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & s.TxnID & ". " & sqlInsert & " " & ex.Message, gMyName, False)
                            ' The child table name is passed instead of TableNameQB, so child
                            ' errors are recorded under the applied-to table.
                            NewError("AppliedToTxnRet", "Populating Sql server", ex.Message, s.TxnID)
                        End Try
                    Next
                    ' Pairs with the ChildTableEvent raised before this refund's inserts. It is
                    ' raised after the last child row whether or not any of them failed.
                    RaiseEvent ChildTableEvent("")
                End If
            End If
        Next

    End Sub
#End Region

End Class
