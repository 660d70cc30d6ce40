Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.ControlChars
Imports System.Data.OleDb

Partial Public Class ARRefundCreditCards

#Region "Populate DB"

    ''' <summary>
    ''' Writes each refund to arrefundcreditcard, updating the row when one with the same TxnID
    ''' exists and inserting otherwise. Then, when gSupportSubTablesPopulate is set, it rewrites
    ''' each refund's appliedtotxnret rows. A failure on one refund or child is logged and the loop
    ''' continues. A cancel leaves earlier writes in place.
    ''' </summary>
    Private Sub AccessPopulate(_aRRefundCreditCardList As List(Of ARRefundCreditCard))
        ' Holds the existence query. It is rebuilt with the same text for every refund, and only
        ' the parameter value changes.
        Dim sSQLCount As String = ""
        ' Shared by the parent UPDATE, the parent INSERT and the child INSERTs, and both Catch
        ' blocks log its current text. When a conversion throws, an UPDATE log shows the clauses
        ' built before the failing field. An INSERT log shows only "INSERT INTO arrefundcreditcard
        ' ( ", because its lists are joined at the end.
        Dim sSQLString As String = ""
        ' Column names for the INSERT being built. They are joined into sSQLString only after
        ' every field has been examined.
        Dim sSQLFieldList As String = ""
        ' Placeholders matching sSQLFieldList one for one, in the same order.
        Dim sSQLValueList As String = ""
        ' Declared as Object because it receives ExecuteScalar's result. With Option Strict Off,
        ' the later test nCount > 0 is resolved at run time on whatever value was returned.
        Dim nCount As Object = 0
        ' Running total of applied transactions across the refunds whose row was written. The
        ' first loop builds it, and the child pass only reads it as the progress total.
        Dim nRecordChildCount As Long = 0
        ' Refunds are written in list order. gRowsAdded and gRowsUpdated are not reset in this
        ' method, so they carry on from whatever value they held before the call.
        For Each dr In _aRRefundCreditCardList
            Try
                ' Cancellation is checked once per refund, before any database work for it.
                ' Refunds written before the cancel stay written. Exit Sub also skips the whole
                ' child-table pass below.
                If gCancel Then
                    ' Handlers get CancelEvent before the method returns. No RecordEvent follows
                    ' for this refund, and no child-table event is raised at all.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Raised once per refund with the same text, before the lookup and the write.
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")
                ' VB Or does not short-circuit, so all three flags are read each time. Any one of
                ' them being true runs the COUNT lookup for this refund.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Existing rows are found by TxnID alone. A null TxnID is looked up as an
                    ' empty string. Any count above zero, duplicates included, sends the refund to
                    ' the UPDATE branch.
                    sSQLCount = "SELECT COUNT(*) FROM arrefundcreditcard WHERE TxnID = @TxnID" ''checking if existing
                    ' commandAccess is a shared field, and this command is replaced by a fresh one
                    ' before the write. No lookup parameter therefore reaches the UPDATE or
                    ' INSERT.
                    commandAccess = New OleDbCommand(sSQLCount, oConnAccess)
                    ' If() turns a null TxnID into an empty string, so the parameter always has a
                    ' value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    ' ExecuteScalar returns the single COUNT value. An exception here sends the
                    ' refund to the Catch before anything is written for it.
                    nCount = commandAccess.ExecuteScalar()
                End If

                ' nCount is declared outside the loop and is only assigned when the lookup above
                ' runs. When none of the three flags holds, this choice uses whatever nCount last
                ' held. Before any lookup that value is 0, so the row is inserted.
                If nCount > 0 Then
                    ''update
                    sSQLString = "UPDATE arrefundcreditcard Set "
                    ' OleDb binds parameters by position, not by name. The AddWithValue calls
                    ' below must therefore run in the same order as their placeholders appear in
                    ' the SQL text. TxnID is added last because its placeholder sits in the
                    ' trailing WHERE clause; moving it earlier would shift every value into the
                    ' wrong column.
                    commandAccess = New OleDbCommand
                    ' Each SET clause below is appended right after its parameter is added, one
                    ' parameter per clause. This keeps the positional binding aligned.
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only SET clause written without a leading comma, and
                        ' every later clause starts with one. When it is empty, the leading comma
                        ' of the first later clause is removed before the WHERE is appended.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses using the current culture. Text it cannot
                            ' read throws, and this refund then goes to the Catch with nothing
                            ' written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' Only the clause text is added here, after the value has already been
                            ' converted. A date that fails to parse therefore never leaves a
                            ' clause without its parameter.
                            sSQLString += "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            ' An empty TimeModified adds neither a clause nor a parameter, so the
                            ' stored value is kept. Otherwise it is parsed in the same way as
                            ' TimeCreated.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSQLString += ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            ' EditSequence is passed as text without conversion, so this field
                            ' cannot throw.
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSQLString += ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Int32.Parse throws FormatException on non-numeric text and
                            ' OverflowException above 2,147,483,647. Either one ends this refund
                            ' in the Catch below before ExecuteNonQuery runs, so nothing is
                            ' written for it.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sSQLString += ",TxnNumber=@TxnNumber"
                        End If
                        ' The UPDATE uses two patterns. Reference, address, RefNumber, Memo and
                        ' currency fields are always written, and an empty value becomes DBNull,
                        ' which clears the stored column. The dates, numbers, amounts and the
                        ' CCTII_ and CCTRI_ fields, ExternalGUID and UserData are skipped when
                        ' empty, so the stored value is kept.
                        If dr.CustomerRef_ListID <> "" Then
                            ' Only the value is chosen here, between the text and DBNull. The
                            ' clause is appended either way, so these always-written columns keep
                            ' the parameter count equal to the placeholder count.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' For example, a refund with an empty CustomerRef_ListID sends DBNull. The
                        ' update then leaves that column NULL instead of keeping the old ID.
                        sSQLString += ",CustomerRef_ListID=@CustomerRef_ListID"
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sSQLString += ",CustomerRef_FullName=@CustomerRef_FullName"
                        If dr.RefundFromAccountRef_ListID <> "" Then
                            ' The refund-from account ID and name are handled separately. An ID
                            ' with an empty name stores the new ID and clears the stored name.
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", Convert.DBNull)
                        End If
                        sSQLString += ",RefundFromAccountRef_ListID=@RefundFromAccountRef_ListID"
                        If dr.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", Convert.DBNull)
                        End If
                        sSQLString += ",RefundFromAccountRef_FullName=@RefundFromAccountRef_FullName"
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        ' The A/R account reference follows the same rule. Neither of its two
                        ' columns is ever left out of the SET list.
                        sSQLString += ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        sSQLString += ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        ' TxnDate belongs to the group that is skipped when empty. An empty date
                        ' adds no clause and keeps the stored date, unlike the RefNumber just
                        ' below.
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSQLString += ",TxnDate=@TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            ' RefNumber is written as text and never parsed. When it is empty, its
                            ' only effect is to clear the column.
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sSQLString += ",RefNumber=@RefNumber"
                        If dr.TotalAmount <> "" Then
                            ' Convert.ToDecimal also follows the current culture. For example,
                            ' "125.50" becomes 125.50 where '.' is the decimal separator. Text
                            ' that does not parse throws and skips the refund.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            sSQLString += ",TotalAmount=@TotalAmount"
                        End If
                        ' The five address lines, city, state, postal code, country and note are
                        ' all written unconditionally. A refund that now has only two address
                        ' lines therefore clears lines three to five.
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Addr1=@Address_Addr1"
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Addr2=@Address_Addr2"
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Addr3=@Address_Addr3"
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Addr4=@Address_Addr4"
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Addr5=@Address_Addr5"
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        sSQLString += ",Address_City=@Address_City"
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        sSQLString += ",Address_State=@Address_State"
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        sSQLString += ",Address_PostalCode=@Address_PostalCode"
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Country=@Address_Country"
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        sSQLString += ",Address_Note=@Address_Note"
                        ' The payment method ID and name are also always written, so an empty one
                        ' clears the stored value.
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        sSQLString += ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sSQLString += ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        ''Memo is a reserved word in Access
                        If dr.Memo <> "" Then
                            ' The parameter name differs from the column name. That does no harm,
                            ' because OleDb ignores names when it binds. Only its place, between
                            ' PaymentMethodRef_FullName and the card fields, matters.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        sSQLString += ",[Memo]=@FooMemo"
                        ' From here through CCTRI_ClientTransID, every field is skipped when
                        ' empty. Stored card and transaction details therefore survive an update
                        ' that lacks them.
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            sSQLString += ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth <> "" Then
                            ' Int32.Parse accepts surrounding whitespace and a leading sign, so
                            ' "07" binds 7 and " 12 " binds 12. Text such as "Jul" throws, and the
                            ' whole refund is skipped.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(dr.CCTII_ExpirationMonth))
                            sSQLString += ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            ' The expiration year is parsed the same way, so a four-digit year
                            ' binds as that number.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(dr.CCTII_ExpirationYear))
                            sSQLString += ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            ' The name, address and postal code on the card are stored as the
                            ' given text, and each is kept when empty.
                            sSQLString += ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            sSQLString += ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            sSQLString += ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            sSQLString += ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            ' The transaction mode and the card transaction type are stored as the
                            ' given text.
                            sSQLString += ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            sSQLString += ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode <> "" Then
                            ' The result code is bound as an integer, so "0" binds 0. An empty
                            ' code keeps the stored value rather than writing 0.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(dr.CCTRI_ResultCode))
                            sSQLString += ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            sSQLString += ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            ' The CCTRI identifiers and codes are passed as text unless they are
                            ' parsed explicitly, and each is kept when empty.
                            sSQLString += ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            sSQLString += ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            sSQLString += ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            sSQLString += ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            sSQLString += ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            sSQLString += ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            sSQLString += ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            ' ResultCode, PaymentGroupingCode and TxnAuthorizationStamp are the
                            ' three CCTRI fields parsed as Int32. The other CCTRI fields are
                            ' passed as text.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(dr.CCTRI_PaymentGroupingCode))
                            sSQLString += ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            sSQLString += ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time goes through Convert.ToDateTime, like the
                            ' other dates. The stamp below is a separate integer field.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sSQLString += ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' Any parse failure in this block discards the whole refund. The
                            ' exception leaves before ExecuteNonQuery, so none of the fields
                            ' already collected above are written either.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sSQLString += ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            ' ClientTransID closes the card-result group. The home-currency
                            ' amount, exchange rate and currency reference come next.
                            sSQLString += ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            ' Under a culture that uses ',' for decimals and '.' for grouping,
                            ' "1.25" is read as 125 rather than one and a quarter. An empty value
                            ' keeps the stored amount.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sSQLString += ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If dr.ExchangeRate <> "" Then
                            ' ExchangeRate follows the same decimal parsing and is kept when
                            ' empty.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSQLString += ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            ' The currency ID and name go back to the always-written pattern, so
                            ' an empty currency clears the stored one.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sSQLString += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSQLString += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If dr.ExternalGUID <> "" Then
                            ' ExternalGUID is passed as the given text, without being parsed or
                            ' reformatted.
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSQLString += ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            ' UserData is the last optional SET clause. The TxnID condition and
                            ' its parameter must come after it.
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSQLString += ",UserData=@UserData"
                        End If
                        ' For example, with TimeCreated empty and TimeModified set, the text
                        ' starts "UPDATE arrefundcreditcard Set ,TimeModified=..." and becomes
                        ' "...Set TimeModified=...". That substring can only occur at the start,
                        ' so no other comma is touched.
                        sSQLString = sSQLString.Replace("UPDATE arrefundcreditcard Set ,", "UPDATE arrefundcreditcard Set ")
                        If dr.TxnID <> "" Then
                            ' The TxnID parameter is bound only together with its WHERE clause, so
                            ' the placeholder and parameter counts still match.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSQLString += " WHERE TxnID=@TxnID"
                        End If
                        ' Connection, type and text are set after the parameters. Their order
                        ' among themselves does not matter, as long as all of them come before
                        ' ExecuteNonQuery.
                        .Connection = oConnAccess
                        ' CommandType.Text makes the provider run sSQLString as SQL rather than as
                        ' the name of a stored query.
                        .CommandType = CommandType.Text
                        ' With only TimeCreated, RefNumber and the always-written fields present,
                        ' the text reads "UPDATE arrefundcreditcard Set
                        ' TimeCreated=@TimeCreated,CustomerRef_ListID=@CustomerRef_ListID,...
                        ' WHERE TxnID=@TxnID".
                        .CommandText = sSQLString
                    End With
                    ' This method opens no transaction, so each successful statement is kept even
                    ' when later refunds fail.
                    commandAccess.ExecuteNonQuery()
                    ' Counts UPDATE statements run, not rows affected, because the ExecuteNonQuery
                    ' result is discarded. An update that matches duplicate rows still adds 1.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    ' Both lists are cleared for each refund. Without this, the previous refund's
                    ' columns would be carried into this statement.
                    sSQLFieldList = ""
                    sSQLValueList = ""
                    ' The opening text. The column and value lists are appended only after every
                    ' field has been examined.
                    sSQLString = "INSERT INTO arrefundcreditcard ( "

                    ' OleDb binds these parameters by position too. Each field appends its column
                    ' name, its placeholder and its parameter in one step, which keeps the three
                    ' lists in the same order.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma, and every
                        ' later one starts with one. The column and value lists depend on it being
                        ' emitted first.
                        If dr.TxnID <> "" Then
                            ' This TxnID is the value the COUNT lookup matches. When a later run
                            ' with the same refund performs the lookup, it finds this row and
                            ' takes the UPDATE path.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSQLFieldList += "TxnID"
                            sSQLValueList += "@TxnID"
                        End If
                        If dr.TimeCreated <> "" Then
                            ' Each date is converted before its column is added. A parse failure
                            ' leaves the lists half-built, but they are dropped with the refund
                            ' and reset for the next one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sSQLFieldList += ",TimeCreated"
                            sSQLValueList += ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSQLFieldList += ",TimeModified"
                            sSQLValueList += ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSQLFieldList += ",EditSequence"
                            sSQLValueList += ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' TxnNumber is bound as Int32 in both paths, so inserted and updated
                            ' rows get the same type.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sSQLFieldList += ",TxnNumber"
                            sSQLValueList += ",@TxnNumber"
                        End If
                        ' An empty field is left out of the INSERT entirely, so that column gets
                        ' whatever the table itself supplies. This differs from the UPDATE, where
                        ' some empty fields are written as DBNull.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            sSQLFieldList += ",CustomerRef_ListID"
                            sSQLValueList += ",@CustomerRef_ListID"
                        End If
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            sSQLFieldList += ",CustomerRef_FullName"
                            sSQLValueList += ",@CustomerRef_FullName"
                        End If
                        If dr.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID)
                            sSQLFieldList += ",RefundFromAccountRef_ListID"
                            sSQLValueList += ",@RefundFromAccountRef_ListID"
                        End If
                        If dr.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName)
                            sSQLFieldList += ",RefundFromAccountRef_FullName"
                            sSQLValueList += ",@RefundFromAccountRef_FullName"
                        End If
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            sSQLFieldList += ",ARAccountRef_ListID"
                            sSQLValueList += ",@ARAccountRef_ListID"
                        End If
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            sSQLFieldList += ",ARAccountRef_FullName"
                            sSQLValueList += ",@ARAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            ' TxnDate in the INSERT is converted in the same way, and an empty
                            ' date leaves the column out.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSQLFieldList += ",TxnDate"
                            sSQLValueList += ",@TxnDate"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sSQLFieldList += ",RefNumber"
                            sSQLValueList += ",@RefNumber"
                        End If
                        If dr.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            sSQLFieldList += ",TotalAmount"
                            sSQLValueList += ",@TotalAmount"
                        End If
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            sSQLFieldList += ",Address_Addr1"
                            sSQLValueList += ",@Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            sSQLFieldList += ",Address_Addr2"
                            sSQLValueList += ",@Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            sSQLFieldList += ",Address_Addr3"
                            sSQLValueList += ",@Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            sSQLFieldList += ",Address_Addr4"
                            sSQLValueList += ",@Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            sSQLFieldList += ",Address_Addr5"
                            sSQLValueList += ",@Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            sSQLFieldList += ",Address_City"
                            sSQLValueList += ",@Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            sSQLFieldList += ",Address_State"
                            sSQLValueList += ",@Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            sSQLFieldList += ",Address_PostalCode"
                            sSQLValueList += ",@Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            sSQLFieldList += ",Address_Country"
                            sSQLValueList += ",@Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            sSQLFieldList += ",Address_Note"
                            sSQLValueList += ",@Address_Note"
                        End If
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                            sSQLFieldList += ",PaymentMethodRef_ListID"
                            sSQLValueList += ",@PaymentMethodRef_ListID"
                        End If
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                            sSQLFieldList += ",PaymentMethodRef_FullName"
                            sSQLValueList += ",@PaymentMethodRef_FullName"
                        End If
                        ''Memo is a reserved word in Access
                        If dr.Memo <> "" Then
                            ' [Memo] is bracketed in the column list too, and its @FooMemo
                            ' placeholder sits at the matching position in the value list.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            sSQLFieldList += ",[Memo]"
                            sSQLValueList += ",@FooMemo"
                        End If
                        If dr.CCTII_CreditCardNumber <> "" Then
                            ' Card fields are inserted as text, apart from the expiration month
                            ' and year, which are parsed as Int32 below.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            sSQLFieldList += ",CCTII_CreditCardNumber"
                            sSQLValueList += ",@CCTII_CreditCardNumber"
                        End If
                        If dr.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(dr.CCTII_ExpirationMonth))
                            sSQLFieldList += ",CCTII_ExpirationMonth"
                            sSQLValueList += ",@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(dr.CCTII_ExpirationYear))
                            sSQLFieldList += ",CCTII_ExpirationYear"
                            sSQLValueList += ",@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            sSQLFieldList += ",CCTII_NameOnCard"
                            sSQLValueList += ",@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            sSQLFieldList += ",CCTII_CreditCardAddress"
                            sSQLValueList += ",@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            sSQLFieldList += ",CCTII_CreditCardPostalCode"
                            sSQLValueList += ",@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            sSQLFieldList += ",CCTII_CommercialCardCode"
                            sSQLValueList += ",@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            sSQLFieldList += ",CCTII_TransactionMode"
                            sSQLValueList += ",@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            sSQLFieldList += ",CCTII_CreditCardTxnType"
                            sSQLValueList += ",@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode <> "" Then
                            ' The result code is parsed as Int32. A refund whose result code is
                            ' not numeric is not inserted at all.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(dr.CCTRI_ResultCode))
                            sSQLFieldList += ",CCTRI_ResultCode"
                            sSQLValueList += ",@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            sSQLFieldList += ",CCTRI_ResultMessage"
                            sSQLValueList += ",@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            sSQLFieldList += ",CCTRI_CreditCardTransID"
                            sSQLValueList += ",@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            sSQLFieldList += ",CCTRI_MerchantAccountNumber"
                            sSQLValueList += ",@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            sSQLFieldList += ",CCTRI_AuthorizationCode"
                            sSQLValueList += ",@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            sSQLFieldList += ",CCTRI_AVSStreet"
                            sSQLValueList += ",@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            sSQLFieldList += ",CCTRI_AVSZip"
                            sSQLValueList += ",@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            sSQLFieldList += ",CCTRI_CardSecurityCodeMatch"
                            sSQLValueList += ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            sSQLFieldList += ",CCTRI_ReconBatchID"
                            sSQLValueList += ",@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(dr.CCTRI_PaymentGroupingCode))
                            sSQLFieldList += ",CCTRI_PaymentGroupingCode"
                            sSQLValueList += ",@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            sSQLFieldList += ",CCTRI_PaymentStatus"
                            sSQLValueList += ",@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            sSQLFieldList += ",CCTRI_TxnAuthorizationTime"
                            sSQLValueList += ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            sSQLFieldList += ",CCTRI_TxnAuthorizationStamp"
                            sSQLValueList += ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            sSQLFieldList += ",CCTRI_ClientTransID"
                            sSQLValueList += ",@CCTRI_ClientTransID"
                        End If
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            ' Decimal columns in the INSERT use the same Convert.ToDecimal parsing
                            ' as the UPDATE, so both paths store a refund's amounts alike.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            sSQLFieldList += ",TotalAmountInHomeCurrency"
                            sSQLValueList += ",@TotalAmountInHomeCurrency"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSQLFieldList += ",ExchangeRate"
                            sSQLValueList += ",@ExchangeRate"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            sSQLFieldList += ",CurrencyRef_ListID"
                            sSQLValueList += ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            sSQLFieldList += ",CurrencyRef_FullName"
                            sSQLValueList += ",@CurrencyRef_FullName"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSQLFieldList += ",ExternalGUID"
                            sSQLValueList += ",@ExternalGUID"
                        End If
                        ' UserData is the last possible column. Its placeholder ends the value
                        ' list before the closing parenthesis is added.
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSQLFieldList += ",UserData"
                            sSQLValueList += ",@UserData"
                        End If
                        ' For example, a refund with only TxnID and TimeCreated set gives "INSERT
                        ' INTO arrefundcreditcard ( TxnID,TimeCreated ) VALUES (
                        ' @TxnID,@TimeCreated )".
                        sSQLString += sSQLFieldList & " ) VALUES ( " & sSQLValueList & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' The finished text has one placeholder per parameter, in the order the
                        ' parameters were added.
                        .CommandText = sSQLString

                    End With
                    ' If the table rejects the row, the exception goes to the Catch and gRowsAdded
                    ' is not incremented.
                    commandAccess.ExecuteNonQuery()
                    ' Counts INSERT statements that ran, one for each refund that reached this
                    ' point.
                    GlobalVariable.gRowsAdded += 1
                End If
                ' The progress count includes only refunds whose write succeeded. Failed refunds
                ' are not counted, so the last reported count can stay below gtotalRecord.
                RaiseEvent RecordEvent((GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated), gtotalRecord)
                ' This sums the applied-transaction counts of successfully written refunds. For
                ' example, three refunds with 2, 0 and 1 applied transactions give 3. A refund
                ' that fails jumps to the Catch before this line, so its children are not counted.
                nRecordChildCount += dr.appliedToTxnRetList.Count
            Catch ex As Exception
                ' A failed refund is logged and recorded through NewError, and the loop moves on
                ' to the next refund. The logged SQL holds placeholders, not the values, so the
                ' values must be found through the logged TxnID.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dr.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                ' The parent error is filed under TableNameQB with the refund's TxnID. The child
                ' Catch below files under the literal name AppliedToTxnRet instead.
                NewError(TableNameQB, "Populating Access", ex.Message, dr.TxnID)
            End Try


        Next

        ' The child pass starts only after every refund has been handled. It walks the whole list
        ' again, including refunds whose own row failed to write.
        If gSupportSubTablesPopulate Then
            ' Refunds are visited in the same order as in the first pass. A cancel in the first
            ' pass exits the method, so this pass never runs after one.
            For Each dr In _aRRefundCreditCardList
                ' A refund with no applied transactions is skipped here. Its existing
                ' appliedtotxnret rows are therefore not removed by this pass.
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' In this pass, cancellation is checked only between refunds that have
                    ' children. Once a refund's child list has started, it runs to the end.
                    If gCancel Then
                        ' The check comes before DeleteChildRecordFromDB, so a cancel leaves this
                        ' refund's existing child rows as they were.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Child rows are replaced, not merged. The refund's TxnID is passed here
                    ' before any of its children are inserted. If an insert below fails, the
                    ' earlier removal is not undone, and only the children that succeeded remain.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' Raised for each refund that has children and gets past the cancel check. It
                    ' is paired with the ChildTableEvent("") after its loop.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' Position within this refund's children, restarting at 0 for each refund.
                    ' With two written refunds holding 2 and 1 children, the progress calls are
                    ' (1,3), (2,3), then (1,3).
                    Dim nChildCount As Long = 0
                    For Each c In dr.appliedToTxnRetList
                        Try
                            ' Incremented before any other work, so a child that then fails still
                            ' advances the reported position.
                            nChildCount += 1
                            ' The total passed here is nRecordChildCount, the sum built in the
                            ' first loop. It is not reset between refunds.
                            RaiseEvent ChildRecordEvent(nChildCount, nRecordChildCount)
                            ' The lists are reset for each child, so one child's columns never
                            ' carry into the next.
                            sSQLFieldList = ""
                            sSQLValueList = ""
                            sSQLString = "INSERT INTO appliedtotxnret ( "


                            ' A fresh command for each child, so no parameter from the parent
                            ' write or an earlier child remains.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' Child inserts follow the same rules as the parent. TxnID is the
                                ' only column without a leading comma, empty fields are omitted,
                                ' and parameters bind by position in the order added.
                                If c.TxnID <> "" Then
                                    ' The child's TxnID is the applied transaction's ID and does
                                    ' not link the row to the refund. The link is carried by
                                    ' PARENT_IDKEY when that is set.
                                    .Parameters.AddWithValue("@TxnID", c.TxnID)
                                    sSQLFieldList += "TxnID"
                                    sSQLValueList += "@TxnID"
                                End If
                                If c.TxnType <> "" Then
                                    ' TxnType is text and is omitted when empty, like the other
                                    ' child fields.
                                    .Parameters.AddWithValue("@TxnType", c.TxnType)
                                    sSQLFieldList += ",TxnType"
                                    sSQLValueList += ",@TxnType"
                                End If
                                If c.TxnDate <> "" Then
                                    ' Child dates go through Convert.ToDateTime in the current
                                    ' culture, the same as the parent dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(c.TxnDate))
                                    sSQLFieldList += ",TxnDate"
                                    sSQLValueList += ",@TxnDate"
                                End If
                                If c.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", c.RefNumber)
                                    sSQLFieldList += ",RefNumber"
                                    sSQLValueList += ",@RefNumber"
                                End If
                                If c.BalanceRemaining <> "" Then
                                    ' Amounts go through Convert.ToDecimal, so a non-numeric
                                    ' string throws and skips only this child. The refund and its
                                    ' other children are unaffected.
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(c.BalanceRemaining))
                                    sSQLFieldList += ",BalanceRemaining"
                                    sSQLValueList += ",@BalanceRemaining"
                                End If
                                If c.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(c.CreditRemaining))
                                    sSQLFieldList += ",CreditRemaining"
                                    sSQLValueList += ",@CreditRemaining"
                                End If
                                If c.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(c.CreditRemainingInHomeCurrency))
                                    sSQLFieldList += ",CreditRemainingInHomeCurrency"
                                    sSQLValueList += ",@CreditRemainingInHomeCurrency"
                                End If
                                If c.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(c.RefundAmountInHomeCurrency))
                                    sSQLFieldList += ",RefundAmountInHomeCurrency"
                                    sSQLValueList += ",@RefundAmountInHomeCurrency"
                                End If
                                If c.Amount <> "" Then
                                    ' Amount and DiscountAmount are decimals. An empty amount is
                                    ' omitted from the insert, not written as 0.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(c.Amount))
                                    sSQLFieldList += ",Amount"
                                    sSQLValueList += ",@Amount"
                                End If
                                If c.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(c.DiscountAmount))
                                    sSQLFieldList += ",DiscountAmount"
                                    sSQLValueList += ",@DiscountAmount"
                                End If
                                If c.DiscountAccountRef_ListID <> "" Then
                                    ' The discount account and class references are plain text,
                                    ' and each is omitted when empty.
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", c.DiscountAccountRef_ListID)
                                    sSQLFieldList += ",DiscountAccountRef_ListID"
                                    sSQLValueList += ",@DiscountAccountRef_ListID"
                                End If
                                If c.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", c.DiscountAccountRef_FullName)
                                    sSQLFieldList += ",DiscountAccountRef_FullName"
                                    sSQLValueList += ",@DiscountAccountRef_FullName"
                                End If
                                If c.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", c.DiscountClassRef_ListID)
                                    sSQLFieldList += ",DiscountClassRef_ListID"
                                    sSQLValueList += ",@DiscountClassRef_ListID"
                                End If
                                If c.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", c.DiscountClassRef_FullName)
                                    sSQLFieldList += ",DiscountClassRef_FullName"
                                    sSQLValueList += ",@DiscountClassRef_FullName"
                                End If
                                If c.PARENT_IDKEY <> "" Then
                                    ' When PARENT_IDKEY is empty, the child is inserted without
                                    ' that column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", c.PARENT_IDKEY)
                                    sSQLFieldList += ",PARENT_IDKEY"
                                    sSQLValueList += ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is left
                                ' out. Any other value is sent as text.
                                If c.SeqNum <> -1 Then
                                    ' For example, a SeqNum of 0 binds the text "0". Only -1 is
                                    ' treated as absent.
                                    .Parameters.AddWithValue("@SeqNum", c.SeqNum.ToString)
                                    sSQLFieldList += ",SeqNum"
                                    sSQLValueList += ",@SeqNum"
                                End If
                                ' For example, a child with TxnID, Amount and SeqNum set gives
                                ' "INSERT INTO appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )".
                                sSQLString += sSQLFieldList & " ) VALUES ( " & sSQLValueList & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSQLString
                            End With
                            ' Child inserts update no row counter. Only the parent counters
                            ' gRowsAdded and gRowsUpdated are kept.
                            commandAccess.ExecuteNonQuery()

                        Catch ex As Exception
                            ' c.TxnID here is the applied transaction's ID, not the refund's. The
                            ' log and NewError entry therefore point at the child. One failed
                            ' child does not stop the rest of the list.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & c.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                            ' The entry carries only the child's own TxnID. The refund's TxnID is
                            ' not part of this log line or the NewError record.
                            NewError("AppliedToTxnRet", "Populating Access", ex.Message, c.TxnID)
                        End Try
                    Next
                    ' Raised after every child of this refund has been tried, failed ones
                    ' included, so the child table name is cleared between refunds.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If
    End Sub
#End Region


End Class
