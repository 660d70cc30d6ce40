Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class ARRefundCreditCards

#Region "Public Methods"

    ''' <summary>
    ''' Writes each refund to arrefundcreditcard, updating when a row with its TxnID is found and
    ''' inserting otherwise. A second pass then replaces each refund's applied lines in
    ''' appliedtotxnret. All statements go through the connection in oConnMySQL. Errors are logged
    ''' per record or per line and do not stop the loop.
    ''' </summary>
    Private Sub MySQLServerPopulate(_aRRefundCreditCardList As List(Of ARRefundCreditCard))
        ' Holds only the text of the COUNT lookup. The writes build their statements in the three
        ' variables below.
        Dim queryString As String = ""
        ' Holds the whole statement being built, an UPDATE or INSERT for the refund and later an
        ' INSERT for each applied line. The Catch blocks log its current text, so a failure thrown
        ' before it is rebuilt logs a statement left from an earlier record or line.
        Dim queryInsertInto1 As String = ""
        ' Comma-joined list of column names for an INSERT, later placed inside the parentheses
        ' after the table name.
        Dim queryInsertInto2 As String = ""
        ' Placeholder list that pairs with the column list entry for entry. Values are matched to
        ' columns by position, so both lists must grow in the same order.
        Dim queryInsertInto3 As String = ""
        ' Declared outside the loop, so its value carries over from one record to the next
        ' whenever the lookup below is skipped.
        Dim queryCount As Object = 0
        ' Int64 running total of applied lines. It is narrowed with CInt only when it is passed to
        ' ChildRecordEvent in the second pass.
        Dim totalSubitems As Int64 = 0
        ' Records are written in list order, each through its own command on the shared
        ' connection. An empty list writes nothing and raises no event in either pass.
        For Each dr As ARRefundCreditCard In _aRRefundCreditCardList
            ' Each record's lookup, statement build and write sit inside this Try, so a parse or
            ' database error on one refund skips only that refund.
            Try
                ' Cancellation is checked once per record, before any statement for it is sent.
                ' Exit Sub here also skips the whole second pass, so no applied lines are written
                ' for any refund.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Raised once per record with the same text, before the lookup, so a listener sees
                ' it even for a record that then fails.
                RaiseEvent StatusEvent("Sending to database: ARRefundCreditCard")

                ' The lookup runs only when at least one of these three flags holds. Otherwise
                ' queryCount keeps the value it had for the previous record. On the first record
                ' that value is 0, so the record goes straight to the insert branch without
                ' checking whether its TxnID is already stored.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' When this lookup runs, it matches on the same TxnID value that the update's
                    ' WHERE clause uses, so a count above zero means the update reaches the rows
                    ' that were counted.
                    queryString = "SELECT COUNT(*) FROM arrefundcreditcard" & " WHERE TxnID = @TxnID"
                    ' commandMySQL is reassigned here and again before each write, so it always
                    ' holds the latest command. oConnMySQL must already be open, or the execute
                    ' call throws and the record goes to the Catch.
                    commandMySQL = New MySqlCommand(queryString, oConnMySQL)
                    ' TxnID is sent as a parameter value, not spliced into the SQL text, so quote
                    ' characters in it cannot change the statement.
                    commandMySQL.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' ExecuteScalar returns the first column of the first row, here the row count
                    ' as a boxed number. That is why queryCount is typed Object and the comparison
                    ' below is made late-bound.
                    queryCount = commandMySQL.ExecuteScalar()
                End If

                ' Any count above zero takes the update path. If more than one stored row shares
                ' this TxnID, the WHERE below matches all of them.
                If queryCount > 0 Then
                    ' The Replace further down matches this prefix literally, including the
                    ' capitalised "Set" and the single spaces around it. Any change to this text
                    ' must be made there as well, or a leading comma is left in the statement.
                    queryInsertInto1 = "UPDATE arrefundcreditcard" & " Set "
                    ' A fresh command per record, so no parameter from the previous record is
                    ' carried into this one.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If dr.TimeCreated <> "" Then
                            ' Date text is read by Convert.ToDateTime using the current culture.
                            ' Text it cannot read throws FormatException, and the record is logged
                            ' and skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' This is the only SET clause without a leading comma; each clause
                            ' appended after it brings its own. When it is empty, the leading
                            ' comma of the next clause is removed before the WHERE is appended.
                            queryInsertInto1 = queryInsertInto1 & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified, like TimeCreated and TxnDate, is parsed to a DateTime and
                        ' written only when its text is present, so a blank leaves the stored
                        ' timestamp as it was.
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            queryInsertInto1 = queryInsertInto1 & ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            ' Each parameter name must match the placeholder appended beside it. A
                            ' placeholder with no parameter, or the reverse, makes the statement
                            ' fail for that record.
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            queryInsertInto1 = queryInsertInto1 & ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Integer.Parse throws FormatException on text that is not a whole
                            ' number. It throws OverflowException outside -2,147,483,648 to
                            ' 2,147,483,647. Either one sends the whole record to the Catch, so
                            ' nothing is written for it.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            queryInsertInto1 = queryInsertInto1 & ",TxnNumber=@TxnNumber"
                        End If
                        ' In the update, some columns are always written and get NULL when the
                        ' source field is empty, so a blank value clears what is stored. These are
                        ' the customer, refund-from account, AR account, RefNumber, address,
                        ' payment method, Memo and currency columns. Every other column is written
                        ' only when its source field has a value, so a blank leaves the stored
                        ' value unchanged.
                        If dr.CustomerRef_ListID <> "" Then
                            ' Each half of a reference is decided on its own. A refund with a
                            ' blank CustomerRef_ListID but a set FullName stores NULL in the
                            ' ListID column and the name in the FullName column.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",CustomerRef_ListID=@CustomerRef_ListID"
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",CustomerRef_FullName=@CustomerRef_FullName"
                        If dr.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",RefundFromAccountRef_ListID=@RefundFromAccountRef_ListID"
                        If dr.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",RefundFromAccountRef_FullName=@RefundFromAccountRef_FullName"
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        ' TxnDate sits among the always-written columns but is conditional. A
                        ' blank TxnDate keeps the stored date, while a blank RefNumber just below
                        ' clears its column.
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            queryInsertInto1 = queryInsertInto1 & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is bound as text and not parsed, so a value such as "0042"
                        ' keeps its leading zeros.
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",RefNumber=@RefNumber"
                        If dr.TotalAmount <> "" Then
                            ' Amounts go through Convert.ToDecimal, so "12.30" is bound as the
                            ' exact decimal 12.30 rather than a binary floating value. The decimal
                            ' separator follows the current culture.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            queryInsertInto1 = queryInsertInto1 & ",TotalAmount=@TotalAmount"
                        End If
                        ' All nine address columns follow the always-written rule. A refund whose
                        ' address holds only Addr1 and City leaves Addr2 through Addr5, State,
                        ' PostalCode, Country and Note set to NULL after the update.
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Addr1=@Address_Addr1"
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Addr2=@Address_Addr2"
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Addr3=@Address_Addr3"
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Addr4=@Address_Addr4"
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Addr5=@Address_Addr5"
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_City=@Address_City"
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_State=@Address_State"
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_PostalCode=@Address_PostalCode"
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Country=@Address_Country"
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Address_Note=@Address_Note"
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        ' A blank Memo is bound as DBNull, so the stored memo becomes NULL and not
                        ' an empty string.
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",Memo=@Memo"
                        ' From here through UserData, a blank source field leaves the stored
                        ' column untouched, because neither the clause nor its parameter is added.
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        ' Expiration month and year go through Integer.Parse, so "07" is stored as
                        ' 7 and " 7 " with surrounding spaces also parses to 7. Text such as "7.0"
                        ' throws FormatException and skips the record.
                        If dr.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dr.CCTII_ExpirationMonth))
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        ' The parsed year gets no range check here. Any text that fits in an Int32
                        ' is accepted and written as it parses.
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dr.CCTII_ExpirationYear))
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            queryInsertInto1 = queryInsertInto1 & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        ' Integer.Parse accepts a leading sign, so a result code of "-5" is stored
                        ' as -5.
                        If dr.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dr.CCTRI_ResultCode))
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        ' Parsed like the other integer fields, so a failure here drops the whole
                        ' refund, including every field already bound above it.
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dr.CCTRI_PaymentGroupingCode))
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        ' The authorization time uses the same culture-dependent
                        ' Convert.ToDateTime as the other date columns, and a blank value leaves
                        ' the stored time unchanged.
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        ' The stamp is parsed into a 32-bit integer. A value such as "3000000000"
                        ' is above 2,147,483,647, so it throws OverflowException and the refund is
                        ' not written.
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            queryInsertInto1 = queryInsertInto1 & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' Home-currency amounts and the exchange rate use Convert.ToDecimal like
                        ' TotalAmount, so "1,234.50" under a culture with a period as decimal
                        ' separator is bound as 1234.50.
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            queryInsertInto1 = queryInsertInto1 & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' Because the rate is a Decimal, a value such as "1.2345" keeps all four
                        ' places when bound. Any rounding is left to the column's declared
                        ' precision.
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            queryInsertInto1 = queryInsertInto1 & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' The two currency columns are always written. A refund with no currency
                        ' reference sets both to NULL on update.
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        queryInsertInto1 = queryInsertInto1 & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExternalGUID is bound as text with no format check, and a blank value
                        ' leaves the stored one in place.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            queryInsertInto1 = queryInsertInto1 & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' In AddRecords only the first refund of the freshly read list has
                        ' UserData set from gUserData. For other refunds the field is whatever the
                        ' response parse left, and a blank leaves the stored value unchanged.
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            queryInsertInto1 = queryInsertInto1 & ",UserData=@UserData"
                        End If
                        ' The customer ListID clause is always appended, so at least one clause
                        ' always follows "Set", and removing the comma never leaves an empty SET
                        ' list. With TimeCreated blank, "Set
                        ' ,CustomerRef_ListID=@CustomerRef_ListID" becomes "Set
                        ' CustomerRef_ListID=@CustomerRef_ListID".
                        queryInsertInto1 = queryInsertInto1.Replace("UPDATE arrefundcreditcard Set ,", "UPDATE arrefundcreditcard Set ")
                        ' The WHERE clause is the last text appended, so any new SET clause has to
                        ' be added above this block.
                        If dr.TxnID <> "" Then
                            ' The same TxnID parameter serves only the WHERE clause; TxnID itself
                            ' is never in the SET list, so the key column is not rewritten.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            queryInsertInto1 = queryInsertInto1 & " WHERE TxnID=@TxnID"
                        End If

                        ' The command was created without a connection, so it is attached here.
                        ' CommandType.Text marks the string as a plain SQL statement.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' For a record holding only TxnID and TimeCreated, the text reads "UPDATE
                        ' arrefundcreditcard Set
                        ' TimeCreated=@TimeCreated,CustomerRef_ListID=@CustomerRef_ListID, ...
                        ' ,CurrencyRef_FullName=@CurrencyRef_FullName WHERE TxnID=@TxnID". The
                        ' always-written columns are bound to NULL.
                        .CommandText = queryInsertInto1
                    End With
                    ' The affected-row count is not read, so gRowsUpdated rises by one per
                    ' statement whether it matched zero, one or several rows.
                    commandMySQL.ExecuteNonQuery()
                    ' The counter is shared and not reset in this method, so it keeps adding
                    ' across calls until something outside resets it.
                    gRowsUpdated += 1
                Else
                    ' Both lists live outside the loop and must be emptied here. Otherwise column
                    ' names and placeholders from the previous record would be carried into this
                    ' statement.
                    queryInsertInto2 = ""
                    queryInsertInto3 = ""
                    ' Unlike the update prefix, this text is not matched by any Replace. The lists
                    ' are joined onto it only after every field has been checked.
                    queryInsertInto1 = "INSERT INTO arrefundcreditcard" & " ( "
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only column and placeholder added without a leading comma,
                        ' so it has to stay first in both lists. Each later name and placeholder
                        ' brings its own comma.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            ' With these two appends the lists read "TxnID" and "@TxnID". A set
                            ' TimeCreated then turns them into "TxnID,TimeCreated" and
                            ' "@TxnID,@TimeCreated".
                            queryInsertInto2 = queryInsertInto2 & "TxnID"
                            queryInsertInto3 = queryInsertInto3 & "@TxnID"
                        End If
                        ' In the insert every column, TimeCreated included, is conditional. A
                        ' blank field simply drops both the name and the placeholder.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            queryInsertInto2 = queryInsertInto2 & ",TimeCreated"
                            queryInsertInto3 = queryInsertInto3 & ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            queryInsertInto2 = queryInsertInto2 & ",TimeModified"
                            queryInsertInto3 = queryInsertInto3 & ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            queryInsertInto2 = queryInsertInto2 & ",EditSequence"
                            queryInsertInto3 = queryInsertInto3 & ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Parsed the same way as in the update branch, so the same
                            ' FormatException or OverflowException sends the record to the Catch
                            ' before anything is inserted.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            queryInsertInto2 = queryInsertInto2 & ",TxnNumber"
                            queryInsertInto3 = queryInsertInto3 & ",@TxnNumber"
                        End If
                        ' Unlike the update branch, a blank customer reference is left out of the
                        ' insert and not bound to NULL. The stored value then comes from the
                        ' column default.
                        If dr.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dr.CustomerRef_ListID)
                            queryInsertInto2 = queryInsertInto2 & ",CustomerRef_ListID"
                            queryInsertInto3 = queryInsertInto3 & ",@CustomerRef_ListID"
                        End If
                        If dr.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dr.CustomerRef_FullName)
                            queryInsertInto2 = queryInsertInto2 & ",CustomerRef_FullName"
                            queryInsertInto3 = queryInsertInto3 & ",@CustomerRef_FullName"
                        End If
                        If dr.RefundFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_ListID", dr.RefundFromAccountRef_ListID)
                            queryInsertInto2 = queryInsertInto2 & ",RefundFromAccountRef_ListID"
                            queryInsertInto3 = queryInsertInto3 & ",@RefundFromAccountRef_ListID"
                        End If
                        If dr.RefundFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@RefundFromAccountRef_FullName", dr.RefundFromAccountRef_FullName)
                            queryInsertInto2 = queryInsertInto2 & ",RefundFromAccountRef_FullName"
                            queryInsertInto3 = queryInsertInto3 & ",@RefundFromAccountRef_FullName"
                        End If
                        If dr.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", dr.ARAccountRef_ListID)
                            queryInsertInto2 = queryInsertInto2 & ",ARAccountRef_ListID"
                            queryInsertInto3 = queryInsertInto3 & ",@ARAccountRef_ListID"
                        End If
                        If dr.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", dr.ARAccountRef_FullName)
                            queryInsertInto2 = queryInsertInto2 & ",ARAccountRef_FullName"
                            queryInsertInto3 = queryInsertInto3 & ",@ARAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            queryInsertInto2 = queryInsertInto2 & ",TxnDate"
                            queryInsertInto3 = queryInsertInto3 & ",@TxnDate"
                        End If
                        ' Bound as text as in the update, but a blank RefNumber is omitted here
                        ' instead of being written as NULL.
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            queryInsertInto2 = queryInsertInto2 & ",RefNumber"
                            queryInsertInto3 = queryInsertInto3 & ",@RefNumber"
                        End If
                        If dr.TotalAmount <> "" Then
                            ' Converted to Decimal like the update's TotalAmount, so both branches
                            ' store the same value for the same text.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dr.TotalAmount))
                            queryInsertInto2 = queryInsertInto2 & ",TotalAmount"
                            queryInsertInto3 = queryInsertInto3 & ",@TotalAmount"
                        End If
                        If dr.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", dr.Address_Addr1)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Addr1"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Addr1"
                        End If
                        If dr.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", dr.Address_Addr2)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Addr2"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Addr2"
                        End If
                        If dr.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", dr.Address_Addr3)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Addr3"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Addr3"
                        End If
                        If dr.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", dr.Address_Addr4)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Addr4"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Addr4"
                        End If
                        If dr.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", dr.Address_Addr5)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Addr5"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Addr5"
                        End If
                        If dr.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", dr.Address_City)
                            queryInsertInto2 = queryInsertInto2 & ",Address_City"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_City"
                        End If
                        If dr.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", dr.Address_State)
                            queryInsertInto2 = queryInsertInto2 & ",Address_State"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_State"
                        End If
                        If dr.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", dr.Address_PostalCode)
                            queryInsertInto2 = queryInsertInto2 & ",Address_PostalCode"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_PostalCode"
                        End If
                        If dr.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", dr.Address_Country)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Country"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Country"
                        End If
                        If dr.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", dr.Address_Note)
                            queryInsertInto2 = queryInsertInto2 & ",Address_Note"
                            queryInsertInto3 = queryInsertInto3 & ",@Address_Note"
                        End If
                        If dr.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dr.PaymentMethodRef_ListID)
                            queryInsertInto2 = queryInsertInto2 & ",PaymentMethodRef_ListID"
                            queryInsertInto3 = queryInsertInto3 & ",@PaymentMethodRef_ListID"
                        End If
                        If dr.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dr.PaymentMethodRef_FullName)
                            queryInsertInto2 = queryInsertInto2 & ",PaymentMethodRef_FullName"
                            queryInsertInto3 = queryInsertInto3 & ",@PaymentMethodRef_FullName"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                            queryInsertInto2 = queryInsertInto2 & ",Memo"
                            queryInsertInto3 = queryInsertInto3 & ",@Memo"
                        End If
                        If dr.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dr.CCTII_CreditCardNumber)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_CreditCardNumber"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_CreditCardNumber"
                        End If
                        ' Same Integer.Parse rule as the update branch: "07" becomes 7, and
                        ' non-numeric text skips the whole refund.
                        If dr.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dr.CCTII_ExpirationMonth))
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_ExpirationMonth"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_ExpirationMonth"
                        End If
                        If dr.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dr.CCTII_ExpirationYear))
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_ExpirationYear"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_ExpirationYear"
                        End If
                        If dr.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dr.CCTII_NameOnCard)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_NameOnCard"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_NameOnCard"
                        End If
                        If dr.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dr.CCTII_CreditCardAddress)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_CreditCardAddress"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_CreditCardAddress"
                        End If
                        If dr.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dr.CCTII_CreditCardPostalCode)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_CreditCardPostalCode"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_CreditCardPostalCode"
                        End If
                        If dr.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dr.CCTII_CommercialCardCode)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_CommercialCardCode"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_CommercialCardCode"
                        End If
                        If dr.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dr.CCTII_TransactionMode)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_TransactionMode"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_TransactionMode"
                        End If
                        If dr.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dr.CCTII_CreditCardTxnType)
                            queryInsertInto2 = queryInsertInto2 & ",CCTII_CreditCardTxnType"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTII_CreditCardTxnType"
                        End If
                        If dr.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dr.CCTRI_ResultCode))
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_ResultCode"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_ResultCode"
                        End If
                        If dr.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dr.CCTRI_ResultMessage)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_ResultMessage"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_ResultMessage"
                        End If
                        If dr.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dr.CCTRI_CreditCardTransID)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_CreditCardTransID"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_CreditCardTransID"
                        End If
                        If dr.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dr.CCTRI_MerchantAccountNumber)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_MerchantAccountNumber"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If dr.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dr.CCTRI_AuthorizationCode)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_AuthorizationCode"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_AuthorizationCode"
                        End If
                        If dr.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dr.CCTRI_AVSStreet)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_AVSStreet"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_AVSStreet"
                        End If
                        If dr.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dr.CCTRI_AVSZip)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_AVSZip"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_AVSZip"
                        End If
                        If dr.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dr.CCTRI_CardSecurityCodeMatch)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_CardSecurityCodeMatch"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dr.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dr.CCTRI_ReconBatchID)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_ReconBatchID"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_ReconBatchID"
                        End If
                        If dr.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dr.CCTRI_PaymentGroupingCode))
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_PaymentGroupingCode"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If dr.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dr.CCTRI_PaymentStatus)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_PaymentStatus"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_PaymentStatus"
                        End If
                        If dr.CCTRI_TxnAuthorizationTime <> "" Then
                            ' A time the current culture cannot read throws here, and no part of
                            ' this refund is inserted.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dr.CCTRI_TxnAuthorizationTime))
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_TxnAuthorizationTime"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If dr.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The same 32-bit limit applies as in the update, so an over-long
                            ' stamp leaves the refund out of the table.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dr.CCTRI_TxnAuthorizationStamp))
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_TxnAuthorizationStamp"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dr.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dr.CCTRI_ClientTransID)
                            queryInsertInto2 = queryInsertInto2 & ",CCTRI_ClientTransID"
                            queryInsertInto3 = queryInsertInto3 & ",@CCTRI_ClientTransID"
                        End If
                        If dr.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dr.TotalAmountInHomeCurrency))
                            queryInsertInto2 = queryInsertInto2 & ",TotalAmountInHomeCurrency"
                            queryInsertInto3 = queryInsertInto3 & ",@TotalAmountInHomeCurrency"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            queryInsertInto2 = queryInsertInto2 & ",ExchangeRate"
                            queryInsertInto3 = queryInsertInto3 & ",@ExchangeRate"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            queryInsertInto2 = queryInsertInto2 & ",CurrencyRef_ListID"
                            queryInsertInto3 = queryInsertInto3 & ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            queryInsertInto2 = queryInsertInto2 & ",CurrencyRef_FullName"
                            queryInsertInto3 = queryInsertInto3 & ",@CurrencyRef_FullName"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            queryInsertInto2 = queryInsertInto2 & ",ExternalGUID"
                            queryInsertInto3 = queryInsertInto3 & ",@ExternalGUID"
                        End If
                        ' A blank UserData leaves the column out, so a newly inserted row gets the
                        ' table default for it.
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            queryInsertInto2 = queryInsertInto2 & ",UserData"
                            queryInsertInto3 = queryInsertInto3 & ",@UserData"
                        End If

                        ' For a record with only TxnID, TimeCreated and TotalAmount set, the text
                        ' becomes "INSERT INTO arrefundcreditcard ( TxnID,TimeCreated,TotalAmount
                        ' ) VALUES ( @TxnID,@TimeCreated,@TotalAmount )". Columns left out take
                        ' whatever the table gives them by default.
                        queryInsertInto1 = queryInsertInto1 & queryInsertInto2 & " )" & " VALUES ( " & queryInsertInto3 & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = queryInsertInto1
                    End With
                    ' Any error the server raises for this insert goes to the Catch, and
                    ' gRowsAdded is not incremented for that refund.
                    commandMySQL.ExecuteNonQuery()
                    ' Shared counter, not reset here. Together with gRowsUpdated it gives the
                    ' progress figure raised just below.
                    gRowsAdded += 1
                End If
                ' Raised only after a successful write. The count passed is rows added plus rows
                ' updated, measured against gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Counted only after the refund row was written, because a failure jumps to the
                ' Catch first. Lines of a refund whose write failed are therefore missing from
                ' this total, although the second pass still inserts them. The sum is the total
                ' passed with ChildRecordEvent.
                totalSubitems += dr.appliedToTxnRetList.Count

            Catch ex As Exception
                ' A failure ends work on this record only, and the loop goes on with the next one.
                ' The logged statement is whatever text queryInsertInto1 held when the error was
                ' thrown.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & queryInsertInto1 & " " & ex.Message, gMyName, False)
                ' Besides the log entry, the failure is recorded under TableNameQB together with
                ' the refund's TxnID.
                NewError(TableNameQB, "Populating MySQL server", ex.Message, dr.TxnID)
            End Try
        Next

        ' CHILD TABLE - None - FOR LOOP
        For Each dr As ARRefundCreditCard In _aRRefundCreditCardList
            ' This pass starts only after every refund has been written. It walks the whole list
            ' again, including refunds whose own write failed above. Nothing here runs unless
            ' gSupportSubTablesPopulate is set.
            If gSupportSubTablesPopulate Then
                ' Only refunds with at least one applied line are visited. For a refund whose list
                ' is empty nothing is deleted, so child rows already stored for it stay in place.
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' Checked before each refund's stored lines are deleted, never between the
                    ' delete and its inserts.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Refunds handled before the cancel keep their rewritten lines. This
                        ' refund and every later one keep the lines already stored.
                        Exit Sub
                    End If

                    ' The stored lines for this refund are removed before the inserts, so the set
                    ' is rewritten rather than added to. This call is outside any Try, so an
                    ' exception from it leaves the method and no later refund's lines are written.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' Every raise of this event is matched by the empty-name raise after the line
                    ' loop, because the inner Try catches each line's failure and nothing between
                    ' them can leave the method.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' Reset for every refund, so the progress count of each refund's lines starts
                    ' again at one.
                    Dim recordCountChild As Int64 = 0

                    ' Lines are written in list order, one INSERT each. There is no batching, so a
                    ' refund with three lines sends three statements.
                    For Each drSub As AppliedToTxnRet In dr.appliedToTxnRetList
                        ' Each line has its own Try, so a bad amount or date on one line does not
                        ' stop the remaining lines of the same refund.
                        Try
                            ' The count rises before the event, so the first event for a refund
                            ' reports 1. If the CInt conversion in that event throws, the reset
                            ' just below has not yet run, so the Catch logs the statement text
                            ' left from the previous line or refund.
                            recordCountChild += 1
                            ' recordCountChild restarts at 1 for each refund, while the total
                            ' covers lines of all refunds written in the first pass. CInt throws
                            ' OverflowException above 2,147,483,647, and the Catch below treats
                            ' that as a failed line.
                            RaiseEvent ChildRecordEvent(CInt(recordCountChild), CInt(totalSubitems))
                            ' Emptied for every line, because the same variables still hold the
                            ' previous line's or the previous refund's columns.
                            queryInsertInto2 = ""
                            queryInsertInto3 = ""
                            queryInsertInto1 = "INSERT INTO appliedtotxnret" & " ( "

                            ' A new command per line means no parameter bound for an earlier line
                            ' can be carried into this statement.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()
                                ' As with the refund row, TxnID must stay first because it is the
                                ' only name added without a comma.
                                If drSub.TxnID <> "" Then
                                    ' The line's own TxnID is used here, not the refund's. The
                                    ' refund's TxnID is used only for the delete above and for the
                                    ' refund row itself.
                                    .Parameters.AddWithValue("@TxnID", drSub.TxnID)
                                    queryInsertInto2 = queryInsertInto2 & "TxnID"
                                    queryInsertInto3 = queryInsertInto3 & "@TxnID"
                                End If
                                ' TxnType is bound as text without any check against a fixed set
                                ' of values.
                                If drSub.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", drSub.TxnType)
                                    queryInsertInto2 = queryInsertInto2 & ",TxnType"
                                    queryInsertInto3 = queryInsertInto3 & ",@TxnType"
                                End If
                                If drSub.TxnDate <> "" Then
                                    ' The same culture-dependent parsing applies here, but a
                                    ' failure drops only this one line, not the refund.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(drSub.TxnDate))
                                    queryInsertInto2 = queryInsertInto2 & ",TxnDate"
                                    queryInsertInto3 = queryInsertInto3 & ",@TxnDate"
                                End If
                                If drSub.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", drSub.RefNumber)
                                    queryInsertInto2 = queryInsertInto2 & ",RefNumber"
                                    queryInsertInto3 = queryInsertInto3 & ",@RefNumber"
                                End If
                                ' Each amount on the line goes through Convert.ToDecimal. A value
                                ' the current culture cannot read throws and drops only this line.
                                If drSub.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(drSub.BalanceRemaining))
                                    queryInsertInto2 = queryInsertInto2 & ",BalanceRemaining"
                                    queryInsertInto3 = queryInsertInto3 & ",@BalanceRemaining"
                                End If
                                If drSub.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(drSub.CreditRemaining))
                                    queryInsertInto2 = queryInsertInto2 & ",CreditRemaining"
                                    queryInsertInto3 = queryInsertInto3 & ",@CreditRemaining"
                                End If
                                If drSub.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(drSub.CreditRemainingInHomeCurrency))
                                    queryInsertInto2 = queryInsertInto2 & ",CreditRemainingInHomeCurrency"
                                    queryInsertInto3 = queryInsertInto3 & ",@CreditRemainingInHomeCurrency"
                                End If
                                If drSub.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(drSub.RefundAmountInHomeCurrency))
                                    queryInsertInto2 = queryInsertInto2 & ",RefundAmountInHomeCurrency"
                                    queryInsertInto3 = queryInsertInto3 & ",@RefundAmountInHomeCurrency"
                                End If
                                If drSub.Amount <> "" Then
                                    ' A blank Amount leaves the column out, so the stored line
                                    ' gets the table default rather than zero.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(drSub.Amount))
                                    queryInsertInto2 = queryInsertInto2 & ",Amount"
                                    queryInsertInto3 = queryInsertInto3 & ",@Amount"
                                End If
                                If drSub.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(drSub.DiscountAmount))
                                    queryInsertInto2 = queryInsertInto2 & ",DiscountAmount"
                                    queryInsertInto3 = queryInsertInto3 & ",@DiscountAmount"
                                End If
                                ' As in the refund insert, a blank discount reference is omitted
                                ' rather than bound to NULL.
                                If drSub.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", drSub.DiscountAccountRef_ListID)
                                    queryInsertInto2 = queryInsertInto2 & ",DiscountAccountRef_ListID"
                                    queryInsertInto3 = queryInsertInto3 & ",@DiscountAccountRef_ListID"
                                End If
                                If drSub.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", drSub.DiscountAccountRef_FullName)
                                    queryInsertInto2 = queryInsertInto2 & ",DiscountAccountRef_FullName"
                                    queryInsertInto3 = queryInsertInto3 & ",@DiscountAccountRef_FullName"
                                End If
                                If drSub.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", drSub.DiscountClassRef_ListID)
                                    queryInsertInto2 = queryInsertInto2 & ",DiscountClassRef_ListID"
                                    queryInsertInto3 = queryInsertInto3 & ",@DiscountClassRef_ListID"
                                End If
                                If drSub.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", drSub.DiscountClassRef_FullName)
                                    queryInsertInto2 = queryInsertInto2 & ",DiscountClassRef_FullName"
                                    queryInsertInto3 = queryInsertInto3 & ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is taken as it stands on the line object. This
                                ' method does not fill it from the refund, so a line whose key is
                                ' blank is stored without it.
                                If drSub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", drSub.PARENT_IDKEY)
                                    queryInsertInto2 = queryInsertInto2 & ",PARENT_IDKEY"
                                    queryInsertInto3 = queryInsertInto3 & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out of the insert; any other
                                ' value is bound as its text form.
                                If drSub.SeqNum <> -1 Then
                                    ' SeqNum is bound as its text form, so 3 is sent as "3", and
                                    ' turning it into the column's type is left to MySQL.
                                    .Parameters.AddWithValue("@SeqNum", drSub.SeqNum.ToString)
                                    queryInsertInto2 = queryInsertInto2 & ",SeqNum"
                                    queryInsertInto3 = queryInsertInto3 & ",@SeqNum"
                                End If

                                ' A line with only TxnID, TxnType and Amount set gives "INSERT
                                ' INTO appliedtotxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                queryInsertInto1 = queryInsertInto1 & queryInsertInto2 & " )" & " VALUES ( " & queryInsertInto3 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = queryInsertInto1
                            End With
                            ' Successful child inserts are not added to gRowsAdded or any other
                            ' counter. Only the refund rows are counted.
                            commandMySQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failed line is logged under its own TxnID, and the loop continues
                            ' with the next line of the same refund.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & drSub.TxnID & ". " & queryInsertInto1 & " " & ex.Message, gMyName, False)
                            ' Line failures are recorded under the fixed name "AppliedToTxnRet"
                            ' and the line's TxnID, while refund failures use TableNameQB and the
                            ' refund's TxnID.
                            NewError("AppliedToTxnRet", "Populating MySQL server", ex.Message, drSub.TxnID)
                        End Try
                    Next

                    ' The empty name closes the child-table phase that opened with
                    ' "AppliedToTxnRet" for this refund. It is raised even when every line of the
                    ' refund failed.
                    RaiseEvent ChildTableEvent("")
                End If
            End If
        Next
    End Sub

#End Region

End Class
