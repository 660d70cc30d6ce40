' Copies a list of received-payment records into a SQL Server database in two passes over the same
' list. The first pass writes one receivepayment row per payment: it counts rows with the
' payment's TxnID to choose between an UPDATE and an INSERT, then builds the statement text and
' its named parameters field by field. The second pass, run only when gSupportSubTablesPopulate is
' set, replaces each payment's appliedtotxnret child rows. Both passes share the class-level
' commandSQL, the already open oConnSQL connection, the global cancel flag and the GlobalVariable
' row counters, and they report progress through the class's events. Each payment, and in the
' second pass each payment's child rows, has its own Try block, so a failure is logged and the
' loop moves on.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient


Partial Public Class ReceivePayments


    'Sql server populate data
    Private Sub SQLServerPopulate(ByVal _receivePaymentList As List(Of ReceivePayment))

        ' Holds the statement text being built. The catch blocks log it, so after a failure the
        ' log shows the text assembled up to the failing field.
        Dim sql As String = ""
        ' sql1 gathers the INSERT column list and sql2 the matching parameter list, in the same
        ' order, so column n is always paired with parameter n.
        Dim sql1 As String = ""
        Dim sql2 As String = ""
        Dim countSql As String = ""
        ' This is an Object because ExecuteScalar returns Object. Under Option Strict Off, the
        ' test recordId > 0 is resolved at run time against the boxed count.
        Dim recordId As Object = 0
        ' A running total of child rows across all payments. It goes up by each payment's
        ' appliedToTxnRetList count after that payment's row is written, and the second pass
        ' passes it to ChildRecordEvent.
        Dim newIDKey As Long = 0

        ' Each payment gets its own Try, so a bad value or a failed statement skips only that
        ' payment's row and the loop goes on to the next.
        For Each rp In _receivePaymentList

            Try
                'Check If Cancel has been requested
                If gCancel = True Then
                    ' Exit Sub leaves both passes. Payments after the cancel point are not
                    ' written, and no child rows are written at all.
                    RaiseEvent CancelEvent()
                    ' Nothing is rolled back. Rows already sent for earlier payments stay in the
                    ' database.
                    Exit Sub
                End If

                ' Cleared so that a failure in the COUNT lookup does not log the previous
                ' payment's statement.
                sql = ""

                ' Raised once per payment, before any database work for it.
                RaiseEvent StatusEvent("Sending to database: ReceivePayment")

                ' The existence check runs only if one of the three global conditions holds. The
                ' null-coalescing If sends an empty string when TxnID is Nothing. recordId is not
                ' reset for each payment, so when the condition is false the UPDATE or INSERT
                ' choice follows the last lookup's count, or the initial 0 when no lookup has run.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then countSql = "SELECT COUNT(*) FROM receivepayment WHERE TxnID = @TxnID" : commandSQL = New SqlClient.SqlCommand(countSql, oConnSQL) : commandSQL.Parameters.AddWithValue("@TxnID", If(rp.TxnID, "")) : recordId = commandSQL.ExecuteScalar() : commandSQL.Dispose()

                ' For example, a count of 1 for TxnID "X" takes the UPDATE path, and a count of 0
                ' falls through to INSERT.
                If recordId > 0 Then

                    ' The Replace call below matches this exact prefix text, "UPDATE
                    ' receivepayment Set " followed by a comma, so its spelling and spacing must
                    ' stay identical in both places.
                    sql = "UPDATE receivepayment Set "
                    ' A new command is built for every payment. Parameters are bound by name, so
                    ' their order need not match the SET clause.
                    commandSQL = New SqlClient.SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' This is the only SET clause without a leading comma, and every later
                        ' clause begins with one. Without TimeCreated, the leading comma is
                        ' removed before the WHERE is appended.
                        If rp.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rp.TimeCreated)) : sql += "TimeCreated =@TimeCreated" 'Date 
                        ' In VB a Nothing string compares equal to "", so a field that is Nothing
                        ' and one that is empty both fail this test. The column is then left out
                        ' of the SET clause and keeps its stored value.
                        If rp.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rp.TimeModified)) : sql += ",TimeModified=@TimeModified" 'Date 
                        If rp.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", rp.EditSequence) : sql += ",EditSequence=@EditSequence" 'String 
                        ' Integer.Parse throws on non-numeric or out-of-range text. The catch then
                        ' logs the error, and this payment's UPDATE is never executed.
                        If rp.TxnNumber <> "" Then .Parameters.AddWithValue("@TxnNumber", Integer.Parse(rp.TxnNumber)) : sql += ",TxnNumber=@TxnNumber" 'Int 
                        ' Reference fields are always in the SET clause. An empty value is sent as
                        ' DBNull, so an update clears the stored column instead of leaving it
                        ' unchanged, unlike the optional fields above.
                        If rp.CustomerRef_ListID <> "" Then .Parameters.AddWithValue("@CustomerRef_ListID", rp.CustomerRef_ListID) Else .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        sql += ",CustomerRef_ListID=@CustomerRef_ListID"


                        If rp.CustomerRef_FullName <> "" Then .Parameters.AddWithValue("@CustomerRef_FullName", rp.CustomerRef_FullName) Else .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        sql += ",CustomerRef_FullName=@CustomerRef_FullName"


                        If rp.ARAccountRef_ListID <> "" Then .Parameters.AddWithValue("@ARAccountRef_ListID", rp.ARAccountRef_ListID) Else .Parameters.AddWithValue("@ARAccountRef_ListID", Convert.DBNull)
                        sql += ",ARAccountRef_ListID=@ARAccountRef_ListID"


                        If rp.ARAccountRef_FullName <> "" Then .Parameters.AddWithValue("@ARAccountRef_FullName", rp.ARAccountRef_FullName) Else .Parameters.AddWithValue("@ARAccountRef_FullName", Convert.DBNull)
                        sql += ",ARAccountRef_FullName=@ARAccountRef_FullName"


                        ' Convert.ToDateTime parses with the current culture. Text it cannot read
                        ' throws, and the catch skips this payment.
                        If rp.TxnDate <> "" Then .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(rp.TxnDate)) : sql += ",TxnDate=@TxnDate" 'Date 

                        If rp.RefNumber <> "" Then .Parameters.AddWithValue("@RefNumber", rp.RefNumber) : sql += ",RefNumber=@RefNumber" 'String 
                        ' The amount is converted to Decimal with the current culture, so "10.50"
                        ' is bound as 10.50. The parameter type then follows from the Decimal
                        ' value.
                        If rp.TotalAmount <> "" Then .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(rp.TotalAmount)) : sql += ",TotalAmount=@TotalAmount" 'Float 
                        If rp.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", rp.CurrencyRef_ListID) Else .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        sql += ",CurrencyRef_ListID=@CurrencyRef_ListID"


                        If rp.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", rp.CurrencyRef_FullName) Else .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        sql += ",CurrencyRef_FullName=@CurrencyRef_FullName"


                        ' Like the other amount fields, an empty ExchangeRate is left out, so the
                        ' stored rate survives the update.
                        If rp.ExchangeRate <> "" Then .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(rp.ExchangeRate)) : sql += ",ExchangeRate=@ExchangeRate" 'Float  
                        If rp.TotalAmountInHomeCurrency <> "" Then .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(rp.TotalAmountInHomeCurrency)) : sql += ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency" 'Float 
                        If rp.PaymentMethodRef_ListID <> "" Then .Parameters.AddWithValue("@PaymentMethodRef_ListID", rp.PaymentMethodRef_ListID) Else .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        sql += ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"


                        If rp.PaymentMethodRef_FullName <> "" Then .Parameters.AddWithValue("@PaymentMethodRef_FullName", rp.PaymentMethodRef_FullName) Else .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        sql += ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"


                        ' The column name is bracketed, and its parameter is named @FooMemo rather
                        ' than after the column. The same parameter name is used in the INSERT
                        ' branch and must match the SET text on the next line.
                        If rp.Memo <> "" Then .Parameters.AddWithValue("@FooMemo", rp.Memo) Else .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        sql += ",[Memo]=@FooMemo"


                        If rp.DepositToAccountRef_ListID <> "" Then .Parameters.AddWithValue("@DepositToAccountRef_ListID", rp.DepositToAccountRef_ListID) Else .Parameters.AddWithValue("@DepositToAccountRef_ListID", Convert.DBNull)
                        sql += ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"


                        If rp.DepositToAccountRef_FullName <> "" Then .Parameters.AddWithValue("@DepositToAccountRef_FullName", rp.DepositToAccountRef_FullName) Else .Parameters.AddWithValue("@DepositToAccountRef_FullName", Convert.DBNull)
                        sql += ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"


                        If rp.UnusedPayment <> "" Then .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(rp.UnusedPayment)) : sql += ",UnusedPayment=@UnusedPayment" 'Float 
                        If rp.UnusedCredits <> "" Then .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(rp.UnusedCredits)) : sql += ",UnusedCredits=@UnusedCredits" 'Float 
                        ' The card fields below are written only when present. An update never
                        ' blanks a stored card value that the incoming record lacks.
                        If rp.CCTII_CreditCardNumber <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardNumber", rp.CCTII_CreditCardNumber) : sql += ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber" 'String 
                        If rp.CCTII_ExpirationMonth <> "" Then .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(rp.CCTII_ExpirationMonth)) : sql += ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth" 'Int 
                        If rp.CCTII_ExpirationYear <> "" Then .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(rp.CCTII_ExpirationYear)) : sql += ",CCTII_ExpirationYear=@CCTII_ExpirationYear" 'Int 
                        If rp.CCTII_NameOnCard <> "" Then .Parameters.AddWithValue("@CCTII_NameOnCard", rp.CCTII_NameOnCard) : sql += ",CCTII_NameOnCard=@CCTII_NameOnCard" 'String 
                        If rp.CCTII_CreditCardAddress <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardAddress", rp.CCTII_CreditCardAddress) : sql += ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress" 'String 
                        If rp.CCTII_CreditCardPostalCode <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", rp.CCTII_CreditCardPostalCode) : sql += ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode" 'String 
                        If rp.CCTII_CommercialCardCode <> "" Then .Parameters.AddWithValue("@CCTII_CommercialCardCode", rp.CCTII_CommercialCardCode) : sql += ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode" 'String 
                        If rp.CCTII_TransactionMode <> "" Then .Parameters.AddWithValue("@CCTII_TransactionMode", rp.CCTII_TransactionMode) : sql += ",CCTII_TransactionMode=@CCTII_TransactionMode" 'String 
                        If rp.CCTII_CreditCardTxnType <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardTxnType", rp.CCTII_CreditCardTxnType) : sql += ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType" 'String 
                        ' Result codes, grouping code and authorization stamp go through
                        ' Integer.Parse, so they must be whole numbers within Int32 range.
                        If rp.CCTRI_ResultCode <> "" Then .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(rp.CCTRI_ResultCode)) : sql += ",CCTRI_ResultCode=@CCTRI_ResultCode" 'Int 
                        If rp.CCTRI_ResultMessage <> "" Then .Parameters.AddWithValue("@CCTRI_ResultMessage", rp.CCTRI_ResultMessage) : sql += ",CCTRI_ResultMessage=@CCTRI_ResultMessage" 'String 
                        If rp.CCTRI_CreditCardTransID <> "" Then .Parameters.AddWithValue("@CCTRI_CreditCardTransID", rp.CCTRI_CreditCardTransID) : sql += ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID" 'String 
                        If rp.CCTRI_MerchantAccountNumber <> "" Then .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", rp.CCTRI_MerchantAccountNumber) : sql += ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber" 'String 
                        If rp.CCTRI_AuthorizationCode <> "" Then .Parameters.AddWithValue("@CCTRI_AuthorizationCode", rp.CCTRI_AuthorizationCode) : sql += ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode" 'String 
                        If rp.CCTRI_AVSStreet <> "" Then .Parameters.AddWithValue("@CCTRI_AVSStreet", rp.CCTRI_AVSStreet) : sql += ",CCTRI_AVSStreet=@CCTRI_AVSStreet" 'String 
                        If rp.CCTRI_AVSZip <> "" Then .Parameters.AddWithValue("@CCTRI_AVSZip", rp.CCTRI_AVSZip) : sql += ",CCTRI_AVSZip=@CCTRI_AVSZip" 'String 
                        If rp.CCTRI_CardSecurityCodeMatch <> "" Then .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", rp.CCTRI_CardSecurityCodeMatch) : sql += ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch" 'String 
                        If rp.CCTRI_ReconBatchID <> "" Then .Parameters.AddWithValue("@CCTRI_ReconBatchID", rp.CCTRI_ReconBatchID) : sql += ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID" 'String 
                        If rp.CCTRI_PaymentGroupingCode <> "" Then .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(rp.CCTRI_PaymentGroupingCode)) : sql += ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode" 'Int 
                        If rp.CCTRI_PaymentStatus <> "" Then .Parameters.AddWithValue("@CCTRI_PaymentStatus", rp.CCTRI_PaymentStatus) : sql += ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus" 'String 
                        If rp.CCTRI_TxnAuthorizationTime <> "" Then .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(rp.CCTRI_TxnAuthorizationTime)) : sql += ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime" 'Date 
                        If rp.CCTRI_TxnAuthorizationStamp <> "" Then .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(rp.CCTRI_TxnAuthorizationStamp)) : sql += ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp" 'Int 
                        If rp.CCTRI_ClientTransID <> "" Then .Parameters.AddWithValue("@CCTRI_ClientTransID", rp.CCTRI_ClientTransID) : sql += ",CCTRI_ClientTransID=@CCTRI_ClientTransID" 'String 
                        If rp.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", rp.ExternalGUID) : sql += ",ExternalGUID=@ExternalGUID" 'String 
                        ' All fifteen custom fields are always in the SET clause. An empty value
                        ' writes NULL, so missing custom data clears any earlier value.
                        If rp.CustomField1 <> "" Then .Parameters.AddWithValue("@CustomField1", rp.CustomField1) Else .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        sql += ",CustomField1=@CustomField1"
                        If rp.CustomField2 <> "" Then .Parameters.AddWithValue("@CustomField2", rp.CustomField2) Else .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        sql += ",CustomField2=@CustomField2"
                        If rp.CustomField3 <> "" Then .Parameters.AddWithValue("@CustomField3", rp.CustomField3) Else .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        sql += ",CustomField3=@CustomField3"
                        If rp.CustomField4 <> "" Then .Parameters.AddWithValue("@CustomField4", rp.CustomField4) Else .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        sql += ",CustomField4=@CustomField4"
                        If rp.CustomField5 <> "" Then .Parameters.AddWithValue("@CustomField5", rp.CustomField5) Else .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        sql += ",CustomField5=@CustomField5"
                        If rp.CustomField6 <> "" Then .Parameters.AddWithValue("@CustomField6", rp.CustomField6) Else .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        sql += ",CustomField6=@CustomField6"
                        If rp.CustomField7 <> "" Then .Parameters.AddWithValue("@CustomField7", rp.CustomField7) Else .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        sql += ",CustomField7=@CustomField7"
                        If rp.CustomField8 <> "" Then .Parameters.AddWithValue("@CustomField8", rp.CustomField8) Else .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        sql += ",CustomField8=@CustomField8"
                        If rp.CustomField9 <> "" Then .Parameters.AddWithValue("@CustomField9", rp.CustomField9) Else .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        sql += ",CustomField9=@CustomField9"
                        If rp.CustomField10 <> "" Then .Parameters.AddWithValue("@CustomField10", rp.CustomField10) Else .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        sql += ",CustomField10=@CustomField10"
                        If rp.CustomField11 <> "" Then .Parameters.AddWithValue("@CustomField11", rp.CustomField11) Else .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        sql += ",CustomField11=@CustomField11"
                        If rp.CustomField12 <> "" Then .Parameters.AddWithValue("@CustomField12", rp.CustomField12) Else .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        sql += ",CustomField12=@CustomField12"
                        If rp.CustomField13 <> "" Then .Parameters.AddWithValue("@CustomField13", rp.CustomField13) Else .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        sql += ",CustomField13=@CustomField13"
                        If rp.CustomField14 <> "" Then .Parameters.AddWithValue("@CustomField14", rp.CustomField14) Else .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        sql += ",CustomField14=@CustomField14"
                        If rp.CustomField15 <> "" Then .Parameters.AddWithValue("@CustomField15", rp.CustomField15) Else .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        sql += ",CustomField15=@CustomField15"
                        ' UserData is written only when non-empty. This does not depend on
                        ' gSupportUserDataField, which affects only whether the existence lookup
                        ' runs.
                        If rp.UserData <> "" Then .Parameters.AddWithValue("@UserData", rp.UserData) : sql += ",UserData=@UserData" 'String 
                        ' For example, "UPDATE receivepayment Set ,TimeModified=@TimeModified,..."
                        ' becomes "UPDATE receivepayment Set TimeModified=@TimeModified,...". The
                        ' SET clause is never empty, because CustomerRef_ListID is always
                        ' appended.
                        sql = sql.Replace("UPDATE receivepayment Set ,", "UPDATE receivepayment Set ")

                        ' TxnID is only the row selector here. It is bound as a parameter but
                        ' never added to the SET list.
                        If rp.TxnID <> "" Then .Parameters.AddWithValue("@TxnID", rp.TxnID) : sql += " WHERE TxnID=@TxnID"

                        ' oConnSQL must already be open. This method neither opens nor closes it.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With


                    ' The affected-row count is not checked, so gRowsUpdated counts UPDATE
                    ' statements run, not rows changed.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    'Update counter
                    GlobalVariable.gRowsUpdated += 1

                Else

                    ' sql holds only the statement prefix until the two lists are joined below. A
                    ' conversion failure partway through therefore logs just this prefix.
                    sql1 = "" : sql2 = "" : sql = "INSERT INTO receivepayment ( " : commandSQL = New SqlClient.SqlCommand

                    With commandSQL

                        .Parameters.Clear()
                        ' TxnID is the only entry added without a leading comma, and every later
                        ' entry begins with one. The column list is well-formed only when TxnID is
                        ' non-empty.
                        If rp.TxnID <> "" Then .Parameters.AddWithValue("@TxnID", rp.TxnID) : sql1 += "TxnID" : sql2 += "@TxnID" 'ID key
                        If rp.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rp.TimeCreated)) : sql1 += ",TimeCreated" : sql2 += ",@TimeCreated" 'Date 
                        If rp.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rp.TimeModified)) : sql1 += ",TimeModified" : sql2 += ",@TimeModified" 'Date 
                        If rp.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", rp.EditSequence) : sql1 += ",EditSequence" : sql2 += ",@EditSequence" 'String 
                        If rp.TxnNumber <> "" Then .Parameters.AddWithValue("@TxnNumber", Integer.Parse(rp.TxnNumber)) : sql1 += ",TxnNumber" : sql2 += ",@TxnNumber" 'Int 
                        ' Unlike the UPDATE branch, an empty reference field is left out entirely.
                        ' The column then gets whatever the table gives an unlisted column,
                        ' instead of an explicit NULL.
                        If rp.CustomerRef_ListID <> "" Then .Parameters.AddWithValue("@CustomerRef_ListID", rp.CustomerRef_ListID) : sql1 += ",CustomerRef_ListID" : sql2 += ",@CustomerRef_ListID"
                        If rp.CustomerRef_FullName <> "" Then .Parameters.AddWithValue("@CustomerRef_FullName", rp.CustomerRef_FullName) : sql1 += ",CustomerRef_FullName" : sql2 += ",@CustomerRef_FullName"
                        If rp.ARAccountRef_ListID <> "" Then .Parameters.AddWithValue("@ARAccountRef_ListID", rp.ARAccountRef_ListID) : sql1 += ",ARAccountRef_ListID" : sql2 += ",@ARAccountRef_ListID"
                        If rp.ARAccountRef_FullName <> "" Then .Parameters.AddWithValue("@ARAccountRef_FullName", rp.ARAccountRef_FullName) : sql1 += ",ARAccountRef_FullName" : sql2 += ",@ARAccountRef_FullName"
                        If rp.TxnDate <> "" Then .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(rp.TxnDate)) : sql1 += ",TxnDate" : sql2 += ",@TxnDate" 'Date 

                        If rp.RefNumber <> "" Then .Parameters.AddWithValue("@RefNumber", rp.RefNumber) : sql1 += ",RefNumber" : sql2 += ",@RefNumber" 'String 
                        If rp.TotalAmount <> "" Then .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(rp.TotalAmount)) : sql1 += ",TotalAmount" : sql2 += ",@TotalAmount" 'Float 
                        If rp.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", rp.CurrencyRef_ListID) : sql1 += ",CurrencyRef_ListID" : sql2 += ",@CurrencyRef_ListID"
                        If rp.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", rp.CurrencyRef_FullName) : sql1 += ",CurrencyRef_FullName" : sql2 += ",@CurrencyRef_FullName"
                        If rp.ExchangeRate <> "" Then .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(rp.ExchangeRate)) : sql1 += ",ExchangeRate" : sql2 += ",@ExchangeRate" 'Float  
                        If rp.TotalAmountInHomeCurrency <> "" Then .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(rp.TotalAmountInHomeCurrency)) : sql1 += ",TotalAmountInHomeCurrency" : sql2 += ",@TotalAmountInHomeCurrency" 'Float 
                        If rp.PaymentMethodRef_ListID <> "" Then .Parameters.AddWithValue("@PaymentMethodRef_ListID", rp.PaymentMethodRef_ListID) : sql1 += ",PaymentMethodRef_ListID" : sql2 += ",@PaymentMethodRef_ListID"
                        If rp.PaymentMethodRef_FullName <> "" Then .Parameters.AddWithValue("@PaymentMethodRef_FullName", rp.PaymentMethodRef_FullName) : sql1 += ",PaymentMethodRef_FullName" : sql2 += ",@PaymentMethodRef_FullName"
                        ' The column is bracketed and the parameter is named @FooMemo, the same
                        ' pairing the UPDATE branch uses.
                        If rp.Memo <> "" Then .Parameters.AddWithValue("@FooMemo", rp.Memo) : sql1 += ",[Memo]" : sql2 += ",@FooMemo"
                        If rp.DepositToAccountRef_ListID <> "" Then .Parameters.AddWithValue("@DepositToAccountRef_ListID", rp.DepositToAccountRef_ListID) : sql1 += ",DepositToAccountRef_ListID" : sql2 += ",@DepositToAccountRef_ListID"
                        If rp.DepositToAccountRef_FullName <> "" Then .Parameters.AddWithValue("@DepositToAccountRef_FullName", rp.DepositToAccountRef_FullName) : sql1 += ",DepositToAccountRef_FullName" : sql2 += ",@DepositToAccountRef_FullName"
                        If rp.UnusedPayment <> "" Then .Parameters.AddWithValue("@UnusedPayment", Convert.ToDecimal(rp.UnusedPayment)) : sql1 += ",UnusedPayment" : sql2 += ",@UnusedPayment" 'Float 
                        If rp.UnusedCredits <> "" Then .Parameters.AddWithValue("@UnusedCredits", Convert.ToDecimal(rp.UnusedCredits)) : sql1 += ",UnusedCredits" : sql2 += ",@UnusedCredits" 'Float 
                        If rp.CCTII_CreditCardNumber <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardNumber", rp.CCTII_CreditCardNumber) : sql1 += ",CCTII_CreditCardNumber" : sql2 += ",@CCTII_CreditCardNumber" 'String 
                        If rp.CCTII_ExpirationMonth <> "" Then .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(rp.CCTII_ExpirationMonth)) : sql1 += ",CCTII_ExpirationMonth" : sql2 += ",@CCTII_ExpirationMonth" 'Int 
                        If rp.CCTII_ExpirationYear <> "" Then .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(rp.CCTII_ExpirationYear)) : sql1 += ",CCTII_ExpirationYear" : sql2 += ",@CCTII_ExpirationYear" 'Int 
                        If rp.CCTII_NameOnCard <> "" Then .Parameters.AddWithValue("@CCTII_NameOnCard", rp.CCTII_NameOnCard) : sql1 += ",CCTII_NameOnCard" : sql2 += ",@CCTII_NameOnCard" 'String 
                        If rp.CCTII_CreditCardAddress <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardAddress", rp.CCTII_CreditCardAddress) : sql1 += ",CCTII_CreditCardAddress" : sql2 += ",@CCTII_CreditCardAddress" 'String 
                        If rp.CCTII_CreditCardPostalCode <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", rp.CCTII_CreditCardPostalCode) : sql1 += ",CCTII_CreditCardPostalCode" : sql2 += ",@CCTII_CreditCardPostalCode" 'String 
                        If rp.CCTII_CommercialCardCode <> "" Then .Parameters.AddWithValue("@CCTII_CommercialCardCode", rp.CCTII_CommercialCardCode) : sql1 += ",CCTII_CommercialCardCode" : sql2 += ",@CCTII_CommercialCardCode" 'String 
                        If rp.CCTII_TransactionMode <> "" Then .Parameters.AddWithValue("@CCTII_TransactionMode", rp.CCTII_TransactionMode) : sql1 += ",CCTII_TransactionMode" : sql2 += ",@CCTII_TransactionMode" 'String 
                        If rp.CCTII_CreditCardTxnType <> "" Then .Parameters.AddWithValue("@CCTII_CreditCardTxnType", rp.CCTII_CreditCardTxnType) : sql1 += ",CCTII_CreditCardTxnType" : sql2 += ",@CCTII_CreditCardTxnType" 'String 
                        If rp.CCTRI_ResultCode <> "" Then .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(rp.CCTRI_ResultCode)) : sql1 += ",CCTRI_ResultCode" : sql2 += ",@CCTRI_ResultCode" 'Int 
                        If rp.CCTRI_ResultMessage <> "" Then .Parameters.AddWithValue("@CCTRI_ResultMessage", rp.CCTRI_ResultMessage) : sql1 += ",CCTRI_ResultMessage" : sql2 += ",@CCTRI_ResultMessage" 'String 
                        If rp.CCTRI_CreditCardTransID <> "" Then .Parameters.AddWithValue("@CCTRI_CreditCardTransID", rp.CCTRI_CreditCardTransID) : sql1 += ",CCTRI_CreditCardTransID" : sql2 += ",@CCTRI_CreditCardTransID" 'String 
                        If rp.CCTRI_MerchantAccountNumber <> "" Then .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", rp.CCTRI_MerchantAccountNumber) : sql1 += ",CCTRI_MerchantAccountNumber" : sql2 += ",@CCTRI_MerchantAccountNumber" 'String 
                        If rp.CCTRI_AuthorizationCode <> "" Then .Parameters.AddWithValue("@CCTRI_AuthorizationCode", rp.CCTRI_AuthorizationCode) : sql1 += ",CCTRI_AuthorizationCode" : sql2 += ",@CCTRI_AuthorizationCode" 'String 
                        If rp.CCTRI_AVSStreet <> "" Then .Parameters.AddWithValue("@CCTRI_AVSStreet", rp.CCTRI_AVSStreet) : sql1 += ",CCTRI_AVSStreet" : sql2 += ",@CCTRI_AVSStreet" 'String 
                        If rp.CCTRI_AVSZip <> "" Then .Parameters.AddWithValue("@CCTRI_AVSZip", rp.CCTRI_AVSZip) : sql1 += ",CCTRI_AVSZip" : sql2 += ",@CCTRI_AVSZip" 'String 
                        If rp.CCTRI_CardSecurityCodeMatch <> "" Then .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", rp.CCTRI_CardSecurityCodeMatch) : sql1 += ",CCTRI_CardSecurityCodeMatch" : sql2 += ",@CCTRI_CardSecurityCodeMatch" 'String 
                        If rp.CCTRI_ReconBatchID <> "" Then .Parameters.AddWithValue("@CCTRI_ReconBatchID", rp.CCTRI_ReconBatchID) : sql1 += ",CCTRI_ReconBatchID" : sql2 += ",@CCTRI_ReconBatchID" 'String 
                        If rp.CCTRI_PaymentGroupingCode <> "" Then .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(rp.CCTRI_PaymentGroupingCode)) : sql1 += ",CCTRI_PaymentGroupingCode" : sql2 += ",@CCTRI_PaymentGroupingCode" 'Int 
                        If rp.CCTRI_PaymentStatus <> "" Then .Parameters.AddWithValue("@CCTRI_PaymentStatus", rp.CCTRI_PaymentStatus) : sql1 += ",CCTRI_PaymentStatus" : sql2 += ",@CCTRI_PaymentStatus" 'String 
                        If rp.CCTRI_TxnAuthorizationTime <> "" Then .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(rp.CCTRI_TxnAuthorizationTime)) : sql1 += ",CCTRI_TxnAuthorizationTime" : sql2 += ",@CCTRI_TxnAuthorizationTime" 'Date 
                        If rp.CCTRI_TxnAuthorizationStamp <> "" Then .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(rp.CCTRI_TxnAuthorizationStamp)) : sql1 += ",CCTRI_TxnAuthorizationStamp" : sql2 += ",@CCTRI_TxnAuthorizationStamp" 'Int 
                        If rp.CCTRI_ClientTransID <> "" Then .Parameters.AddWithValue("@CCTRI_ClientTransID", rp.CCTRI_ClientTransID) : sql1 += ",CCTRI_ClientTransID" : sql2 += ",@CCTRI_ClientTransID" 'String 
                        If rp.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", rp.ExternalGUID) : sql1 += ",ExternalGUID" : sql2 += ",@ExternalGUID" 'String 
                        ' Custom fields are always listed, with DBNull when empty, so every
                        ' inserted row states all fifteen explicitly.
                        If rp.CustomField1 <> "" Then .Parameters.AddWithValue("@CustomField1", rp.CustomField1) Else .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        sql1 += ",CustomField1" : sql2 += ",@CustomField1"
                        If rp.CustomField2 <> "" Then .Parameters.AddWithValue("@CustomField2", rp.CustomField2) Else .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        sql1 += ",CustomField2" : sql2 += ",@CustomField2"
                        If rp.CustomField3 <> "" Then .Parameters.AddWithValue("@CustomField3", rp.CustomField3) Else .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        sql1 += ",CustomField3" : sql2 += ",@CustomField3"
                        If rp.CustomField4 <> "" Then .Parameters.AddWithValue("@CustomField4", rp.CustomField4) Else .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        sql1 += ",CustomField4" : sql2 += ",@CustomField4"
                        If rp.CustomField5 <> "" Then .Parameters.AddWithValue("@CustomField5", rp.CustomField5) Else .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        sql1 += ",CustomField5" : sql2 += ",@CustomField5"
                        If rp.CustomField6 <> "" Then .Parameters.AddWithValue("@CustomField6", rp.CustomField6) Else .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        sql1 += ",CustomField6" : sql2 += ",@CustomField6"
                        If rp.CustomField7 <> "" Then .Parameters.AddWithValue("@CustomField7", rp.CustomField7) Else .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        sql1 += ",CustomField7" : sql2 += ",@CustomField7"
                        If rp.CustomField8 <> "" Then .Parameters.AddWithValue("@CustomField8", rp.CustomField8) Else .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        sql1 += ",CustomField8" : sql2 += ",@CustomField8"
                        If rp.CustomField9 <> "" Then .Parameters.AddWithValue("@CustomField9", rp.CustomField9) Else .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        sql1 += ",CustomField9" : sql2 += ",@CustomField9"
                        If rp.CustomField10 <> "" Then .Parameters.AddWithValue("@CustomField10", rp.CustomField10) Else .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        sql1 += ",CustomField10" : sql2 += ",@CustomField10"
                        If rp.CustomField11 <> "" Then .Parameters.AddWithValue("@CustomField11", rp.CustomField11) Else .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        sql1 += ",CustomField11" : sql2 += ",@CustomField11"
                        If rp.CustomField12 <> "" Then .Parameters.AddWithValue("@CustomField12", rp.CustomField12) Else .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        sql1 += ",CustomField12" : sql2 += ",@CustomField12"
                        If rp.CustomField13 <> "" Then .Parameters.AddWithValue("@CustomField13", rp.CustomField13) Else .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        sql1 += ",CustomField13" : sql2 += ",@CustomField13"
                        If rp.CustomField14 <> "" Then .Parameters.AddWithValue("@CustomField14", rp.CustomField14) Else .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        sql1 += ",CustomField14" : sql2 += ",@CustomField14"
                        If rp.CustomField15 <> "" Then .Parameters.AddWithValue("@CustomField15", rp.CustomField15) Else .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        sql1 += ",CustomField15" : sql2 += ",@CustomField15"
                        ' Like the UPDATE branch, UserData appears only when it has text.
                        If rp.UserData <> "" Then .Parameters.AddWithValue("@UserData", rp.UserData) : sql1 += ",UserData" : sql2 += ",@UserData" 'String 


                        ' For example, a payment with only TxnID and TotalAmount set yields
                        ' "INSERT INTO receivepayment (
                        ' TxnID,TotalAmount,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TotalAmount,@CustomField1,...,@CustomField15 )".
                        sql += sql1 + " ) VALUES ( " + sql2 + " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql

                    End With


                    ' A duplicate key or type mismatch raised by the server is caught below, and
                    ' gRowsAdded is not incremented for that payment.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    'Update counter
                    GlobalVariable.gRowsAdded += 1

                End If

                'Raise event to report back rows added
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                'total child records so we can gather and report it if needed by client
                newIDKey += rp.appliedToTxnRetList.Count

            Catch ex As Exception

                ' The log line holds the TxnID, the partial or full statement text and the
                ' exception message. NewError records the failure separately under TableNameQB.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & rp.TxnID & ". " & sql & " " & ex.Message, gMyName, False) : NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                ' commandSQL is shared at class level, so it is disposed here before the next
                ' payment assigns a new command.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()

            End Try


        Next

        ' The child pass walks the whole list again. It does not check whether the parent row from
        ' the first pass was written.
        If gSupportSubTablesPopulate Then

            For Each rp In _receivePaymentList

                ' Payments with no applied transactions are skipped entirely, so no delete runs
                ' for them and any child rows already stored for them are left as they are.
                If rp.appliedToTxnRetList.Count > 0 Then

                    Try

                        'Check If Cancel has been requested
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Delete previous
                        DeleteChildRecordFromDB("appliedtotxnret", rp.TxnID)

                        'Add new rows
                        RaiseEvent ChildTableEvent("AppliedToTxnRet")
                        ' Announces the child table once per payment that has children, before its
                        ' rows are sent.
                        RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                        'Loop through sub item
                        Dim subtableCount As Long = 0
                        ' subtableCount restarts at 1 for each payment, while newIDKey stays the
                        ' grand total. For example, with payments holding 2 and 3 children, the
                        ' events report 1/5, 2/5, then 1/5, 2/5, 3/5.
                        For Each subtable As AppliedToTxnRet In rp.appliedToTxnRetList

                            'Update count
                            subtableCount += 1

                            'Raise event
                            RaiseEvent ChildRecordEvent(subtableCount, newIDKey)

                            ' Resets the column and parameter lists for each child row, so lists
                            ' from one row never leak into the next.
                            sql1 = "" : sql2 = ""

                            sql = "INSERT INTO appliedtotxnret ( " : commandSQL = New SqlClient.SqlCommand

                            With commandSQL

                                .Parameters.Clear()

                                ' As in the parent INSERT, TxnID carries no leading comma, so a
                                ' child row with an empty TxnID produces an invalid column list
                                ' and stops the remaining children of this payment.
                                If subtable.TxnID <> "" Then .Parameters.AddWithValue("@TxnID", subtable.TxnID) : sql1 += "TxnID" : sql2 += "@TxnID" 'ID key
                                If subtable.TxnType <> "" Then .Parameters.AddWithValue("@TxnType", subtable.TxnType) : sql1 += ",TxnType" : sql2 += ",@TxnType" 'String 
                                If subtable.TxnDate <> "" Then .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(subtable.TxnDate)) : sql1 += ",TxnDate" : sql2 += ",@TxnDate" 'Date 
                                If subtable.RefNumber <> "" Then .Parameters.AddWithValue("@RefNumber", subtable.RefNumber) : sql1 += ",RefNumber" : sql2 += ",@RefNumber" 'String 
                                ' The balance and amount fields go through Convert.ToDecimal.
                                ' Unparseable text throws and ends this payment's child loop.
                                If subtable.BalanceRemaining <> "" Then .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(subtable.BalanceRemaining)) : sql1 += ",BalanceRemaining" : sql2 += ",@BalanceRemaining"
                                If subtable.CreditRemaining <> "" Then .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(subtable.CreditRemaining)) : sql1 += ",CreditRemaining" : sql2 += ",@CreditRemaining"
                                If subtable.CreditRemainingInHomeCurrency <> "" Then .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(subtable.CreditRemainingInHomeCurrency)) : sql1 += ",CreditRemainingInHomeCurrency" : sql2 += ",@CreditRemainingInHomeCurrency"
                                If subtable.RefundAmountInHomeCurrency <> "" Then .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(subtable.RefundAmountInHomeCurrency)) : sql1 += ",RefundAmountInHomeCurrency" : sql2 += ",@RefundAmountInHomeCurrency"
                                If subtable.Amount <> "" Then .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subtable.Amount)) : sql1 += ",Amount" : sql2 += ",@Amount"
                                If subtable.DiscountAmount <> "" Then .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(subtable.DiscountAmount)) : sql1 += ",DiscountAmount" : sql2 += ",@DiscountAmount"
                                If subtable.DiscountAccountRef_ListID <> "" Then .Parameters.AddWithValue("@DiscountAccountRef_ListID", subtable.DiscountAccountRef_ListID) : sql1 += ",DiscountAccountRef_ListID" : sql2 += ",@DiscountAccountRef_ListID"
                                If subtable.DiscountAccountRef_FullName <> "" Then .Parameters.AddWithValue("@DiscountAccountRef_FullName", subtable.DiscountAccountRef_FullName) : sql1 += ",DiscountAccountRef_FullName" : sql2 += ",@DiscountAccountRef_FullName"

                                If subtable.DiscountClassRef_ListID <> "" Then .Parameters.AddWithValue("@DiscountClassRef_ListID", subtable.DiscountClassRef_ListID) : sql1 += ",DiscountClassRef_ListID" : sql2 += ",@DiscountClassRef_ListID"

                                If subtable.DiscountClassRef_FullName <> "" Then .Parameters.AddWithValue("@DiscountClassRef_FullName", subtable.DiscountClassRef_FullName) : sql1 += ",DiscountClassRef_FullName" : sql2 += ",@DiscountClassRef_FullName"

                                'Avoid duplicate of missing data by adding the ID key of parent table
                                If subtable.PARENT_IDKEY <> "" Then .Parameters.AddWithValue("@PARENT_IDKEY", subtable.PARENT_IDKEY) : sql1 += ",PARENT_IDKEY" : sql2 += ",@PARENT_IDKEY"


                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is left out. Any other value is bound as its string form, which
                                ' the server converts to the column type.
                                If Not subtable.SeqNum = -1 Then .Parameters.AddWithValue("@SeqNum", subtable.SeqNum.ToString) : sql1 += ",SeqNum" : sql2 += ",@SeqNum"


                                ' Builds the same kind of paired column and value lists as the
                                ' parent INSERT.
                                sql += sql1 + " ) VALUES ( " + sql2 + " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql

                            End With


                            ' Each child row is a separate statement with no enclosing
                            ' transaction. Rows inserted before a failure remain after the earlier
                            ' delete.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next

                        'Raise event         
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception

                        ' A failure on any child row ends that payment's child loop, so its later
                        ' children are not inserted and ChildTableEvent("") is not raised for it.
                        ' The outer loop continues with the next payment.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & rp.TxnID & ". " & sql & " " & ex.Message, gMyName, False) : NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()

                    End Try

                End If

            Next

        End If

    End Sub

End Class
