Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class ItemReceipts
#Region "Public Methods"
#Region "Populate Database Tables"
#Region "ODBC"

#End Region
#Region "SQL Server"

    ''' <summary>
    ''' Writes each receipt header to itemreceipt and then, when gSupportSubTablesPopulate is set,
    ''' rewrites the four child tables. Finally it registers every receipt in the items table. Each
    ''' pass walks the whole list again, in the order header, linked transactions, expense lines,
    ''' item lines, group lines, items. Errors are caught per receipt, so one bad record never stops
    ''' the others.
    ''' </summary>
    Private Sub SQLServerPopulate(_itemReceiptList As List(Of ItemReceipt))

        ' sql is declared outside the loops so each Catch can log the statement that was being
        ' built when the failure happened.
        Dim sql As String = ""
        ' subSQL holds only the text of the COUNT lookup. The error logs print sql, not subSQL, so
        ' a failure in the lookup is logged with whatever sql held at that moment, which is the
        ' empty string set at the start of the receipt.
        Dim subSQL As String = ""
        ' subSQL2 collects the column names of each INSERT this method builds. It is cleared
        ' before every statement, so names from an earlier receipt or line never leak into the
        ' next statement.
        Dim subSQL2 As String = ""
        ' subSQL3 collects the parameter placeholders that pair with subSQL2. Both strings are
        ' appended in the same step for each column and cleared together, so the nth column always
        ' matches the nth placeholder.
        Dim subSQL3 As String = ""
        ' rCount is an Object because ExecuteScalar returns Object. It starts at 0, so with no
        ' lookup the first record is inserted.
        Dim rCount As Object = 0
        ' These totals count child lines across all receipts whose header step succeeded. They
        ' serve as the denominator for the child progress events.
        Dim linkedTxnCount As Long = 0
        ' All four totals are complete once the header loop ends. The child passes read them but
        ' never change them, so each progress denominator is fixed for the rest of the call.
        Dim expenseLineRetCount As Long = 0
        Dim itemLineRetCount As Long = 0
        Dim itemGroupLineRetCount As Long = 0

        ' This outer Try has no Catch, and its Finally is empty. Errors inside a receipt are
        ' handled by the inner Try. An error outside it reaches the caller instead. One such case
        ' is For Each over a list that is Nothing, which throws NullReferenceException.
        Try
            ' Receipts are handled in list order. The child passes and the items pass below walk
            ' the same list again in the same order.
            For Each itemReceip As ItemReceipt In _itemReceiptList
                ' The per-receipt Try covers the lookup, the value parsing and the statement. If
                ' any of these throws, only this receipt's header is skipped, and its lines are
                ' not added to the child totals.
                Try
                    ' A cancel here stops every later pass as well. Receipts already written in
                    ' this loop get no child rows and no items entry in this call.
                    If gCancel = True Then
                        ' CancelEvent is raised before leaving, so listeners see the stop even
                        ' though nothing is returned. The Return still runs the empty Finally on
                        ' the way out.
                        RaiseEvent CancelEvent()
                        Return
                    End If

                    ' sql is cleared at the top of each receipt. If the count lookup then throws,
                    ' the log shows an empty statement instead of the previous receipt's UPDATE or
                    ' INSERT text.
                    sql = ""
                    ' One status event is raised per receipt, before any database call. A long
                    ' list therefore produces as many status events as receipts.
                    RaiseEvent StatusEvent("Sending to database: ItemReceipt")

                    'check if already created - if update mode
                    If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                        ' The lookup is skipped only when all three conditions fail together:
                        ' gSupportUserDataField is False, gAppendData is non-empty and
                        ' gTableHasRecords is False. In that case rCount alone picks the branch.
                        subSQL = "SELECT COUNT(*) FROM itemreceipt WHERE TxnID = @TxnID"
                        ' The lookup command is bound to oConnSQL, which must already be open.
                        ' commandSQL is not declared in this method, so this assignment replaces
                        ' whatever command the shared variable held before.
                        commandSQL = New SqlCommand(subSQL, oConnSQL)
                        ' If(TxnID, "") sends an empty string when TxnID is Nothing, because a
                        ' parameter whose value is Nothing is treated as not supplied and the
                        ' command fails.
                        commandSQL.Parameters.AddWithValue("@TxnID", If(itemReceip.TxnID, ""))
                        ' COUNT(*) with no GROUP BY always returns exactly one row, so
                        ' ExecuteScalar yields a number and never Nothing. For example, two stored
                        ' rows with the same TxnID give 2. That still takes the update branch, and
                        ' the UPDATE then changes both rows while gRowsUpdated rises by one.
                        rCount = commandSQL.ExecuteScalar()
                    End If

                    ' rCount is refreshed only when the lookup above runs. Otherwise it keeps the
                    ' value from the previous record, or 0 for the first record, and a value of 0
                    ' sends the record down the INSERT branch. ExecuteScalar returns a boxed
                    ' Integer, so this comparison is late bound on an Object.
                    If rCount > 0 Then

                        ' The Replace near the end of this branch looks for exactly "UPDATE
                        ' itemreceipt Set ,". If the text or spacing here changes, the leading
                        ' comma is no longer stripped and the statement fails to parse.
                        sql = "UPDATE itemreceipt Set "

                        ' A fresh command is made for each statement. Parameter names can
                        ' therefore repeat from record to record without clashing, and Clear has
                        ' nothing to remove.
                        commandSQL = New SqlCommand
                        ' A command made with no arguments has no connection, text or parameters
                        ' yet. All three are filled in before the With block ends, and the
                        ' connection and text are set last.
                        With commandSQL
                            .Parameters.Clear()

                            ' The SET list starts with TimeCreated, and every later assignment
                            ' carries a leading comma. Without TimeCreated that comma is removed
                            ' before the WHERE is added.
                            If (itemReceip.TimeCreated <> "") Then
                                ' Convert.ToDateTime reads the text using the current culture's
                                ' date format.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemReceip.TimeCreated))
                                sql = sql & "TimeCreated=@TimeCreated"
                            End If

                            ' In VB a Nothing string compares equal to "", so these checks treat a
                            ' missing field and an empty field alike.
                            If (itemReceip.TimeModified <> "") Then
                                ' AddWithValue sends a DateTime as the SQL Server datetime type,
                                ' which only accepts years 1753 through 9999. A timestamp outside
                                ' that range fails when the statement runs, and the record goes to
                                ' the Catch.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemReceip.TimeModified))
                                ' When TimeModified is empty, its assignment is left out of the
                                ' SET list, so the stored modified time stays as it was instead of
                                ' being cleared.
                                sql = sql & ",TimeModified=@TimeModified"
                            End If

                            ' EditSequence is sent as text without parsing, so any string is
                            ' accepted. An empty one keeps the stored value.
                            If (itemReceip.EditSequence <> "") Then
                                .Parameters.AddWithValue("@EditSequence", itemReceip.EditSequence)
                                sql = sql & ",EditSequence=@EditSequence"
                            End If

                            ' The test is on the text, so a TxnNumber of "0" is still parsed and
                            ' written. Only an empty or missing value is skipped.
                            If (itemReceip.TxnNumber <> "") Then
                                ' Int32.Parse throws on text that is not a whole number or lies
                                ' outside the Int32 range. In that case the record is not updated.
                                .Parameters.AddWithValue("@TxnNumber", Int32.Parse(itemReceip.TxnNumber))
                                ' The parsed Int32 is sent as the SQL int type, matching the range
                                ' Int32.Parse has already enforced.
                                sql = sql & ",TxnNumber=@TxnNumber"
                            End If

                            ' Reference fields, RefNumber, Memo and the custom fields are always
                            ' assigned, with DBNull when the value is empty, so a value cleared at
                            ' the source is cleared here too. Dates, amounts, TxnNumber,
                            ' EditSequence, IsTaxIncluded, the sales-tax code, ExternalGUID and
                            ' UserData are assigned only when present. An empty value for any of
                            ' those leaves the stored column unchanged.
                            If (itemReceip.VendorRef_ListID <> "") Then
                                ' The ListID and FullName of each reference are tested separately.
                                ' A record can carry one without the other. For example, a ListID
                                ' with an empty FullName stores the ID and sets the name column to
                                ' NULL.
                                .Parameters.AddWithValue("@VendorRef_ListID", itemReceip.VendorRef_ListID)
                            Else
                                ' Convert.DBNull is DBNull.Value, which SqlClient sends as SQL
                                ' NULL. That is how an empty reference clears the stored column.
                                .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                            End If
                            ' The assignment is appended after the If, whichever branch ran. The
                            ' placeholder and its parameter therefore always exist together.
                            sql = sql & ",VendorRef_ListID=@VendorRef_ListID"


                            ' The vendor name follows the same always-assigned rule as the vendor
                            ' ID, so a vendor removed at the source clears both columns.
                            If (itemReceip.VendorRef_FullName <> "") Then
                                .Parameters.AddWithValue("@VendorRef_FullName", itemReceip.VendorRef_FullName)
                            Else
                                .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                            End If
                            sql = sql & ",VendorRef_FullName=@VendorRef_FullName"

                            ' The payable-account reference is always assigned, just like the
                            ' vendor. An account missing from the fetched record becomes NULL in
                            ' both columns.
                            If (itemReceip.APAccountRef_ListID <> "") Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", itemReceip.APAccountRef_ListID)
                            Else
                                .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                            End If
                            sql = sql & ",APAccountRef_ListID=@APAccountRef_ListID"

                            ' The full name is stored as received, with no trimming or case
                            ' change, so the column holds exactly the text the record carried.
                            If (itemReceip.APAccountRef_FullName <> "") Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", itemReceip.APAccountRef_FullName)
                            Else
                                .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                            End If
                            sql = sql & ",APAccountRef_FullName=@APAccountRef_FullName"

                            ' TxnDate is assigned only when present. An empty date keeps the
                            ' stored date rather than writing NULL.
                            If (itemReceip.TxnDate <> "") Then
                                ' TxnDate uses the same culture-dependent parse and the same
                                ' datetime range as the two timestamps.
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itemReceip.TxnDate))
                                sql = sql & ",TxnDate=@TxnDate"
                            End If

                            If (itemReceip.TotalAmount <> "") Then
                                ' Convert.ToDecimal follows the current culture. Under a culture
                                ' whose decimal separator is a comma, a value such as "12.50" can
                                ' be read as 1250. A value that cannot be parsed at all throws,
                                ' and the record goes to the Catch.
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemReceip.TotalAmount))
                                ' An empty TotalAmount leaves the stored total unchanged rather
                                ' than setting it to zero or NULL.
                                sql = sql & ",TotalAmount=@TotalAmount"
                            End If

                            ' Both currency columns are always assigned. A receipt that arrives
                            ' with no currency reference clears any currency stored earlier.
                            If (itemReceip.CurrencyRef_ListID <> "") Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", itemReceip.CurrencyRef_ListID)
                            Else
                                .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                            End If
                            sql = sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                            ' The currency name is written independently of the ID, so the two
                            ' columns can end up with one NULL and one set.
                            If (itemReceip.CurrencyRef_FullName <> "") Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", itemReceip.CurrencyRef_FullName)
                            Else
                                .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                            End If
                            sql = sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                            ' The liability-account reference follows the always-assigned rule:
                            ' present values are written and empty ones become NULL.
                            If (itemReceip.LiabilityAccountRef_ListID <> "") Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_ListID", itemReceip.LiabilityAccountRef_ListID)
                            Else
                                .Parameters.AddWithValue("@LiabilityAccountRef_ListID", Convert.DBNull)
                            End If
                            sql = sql & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"

                            ' As with every FullName in this statement, the text is stored
                            ' unchanged and only tested for emptiness.
                            If (itemReceip.LiabilityAccountRef_FullName <> "") Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_FullName", itemReceip.LiabilityAccountRef_FullName)
                            Else
                                .Parameters.AddWithValue("@LiabilityAccountRef_FullName", Convert.DBNull)
                            End If
                            sql = sql & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"

                            ' The exchange rate is parsed to Decimal, so its digits are kept
                            ' exactly rather than rounded through floating point. An empty rate
                            ' keeps the stored rate.
                            If (itemReceip.ExchangeRate <> "") Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itemReceip.ExchangeRate))
                                sql = sql & ",ExchangeRate=@ExchangeRate"
                            End If

                            ' The home-currency total uses the same Decimal parse. Unparseable
                            ' text throws, and the whole header update for this receipt is
                            ' skipped.
                            If (itemReceip.TotalAmountInHomeCurrency <> "") Then
                                .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(itemReceip.TotalAmountInHomeCurrency))
                                sql = sql & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                            End If

                            ' RefNumber is stored as text, so a value such as "007" keeps its
                            ' leading zeros. An empty one becomes NULL.
                            If (itemReceip.RefNumber <> "") Then
                                .Parameters.AddWithValue("@RefNumber", itemReceip.RefNumber)
                            Else
                                .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                            End If
                            sql = sql & ",RefNumber=@RefNumber"

                            ' In the update, an empty memo clears the stored memo to NULL. The
                            ' insert branch leaves the column out instead, so a new row gets the
                            ' column default.
                            If (itemReceip.Memo <> "") Then
                                .Parameters.AddWithValue("@FooMemo", itemReceip.Memo)
                            Else
                                .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                            End If
                            sql = sql & ",[Memo]=@FooMemo"

                            If (itemReceip.IsTaxIncluded <> "") Then
                                ' Convert.ToBoolean accepts only "True" or "False" in any letter
                                ' case, with surrounding spaces allowed. Any other text, such as
                                ' "1", throws FormatException and sends the record to the Catch.
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itemReceip.IsTaxIncluded))
                                ' The parsed Boolean is sent as the SQL bit type, True as 1 and
                                ' False as 0.
                                sql = sql & ",IsTaxIncluded=@IsTaxIncluded"
                            End If

                            ' The ListID and FullName of the sales-tax code are tested separately,
                            ' so either one can be updated while the other keeps its stored value.
                            If (itemReceip.SalesTaxCodeRef_ListID <> "") Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemReceip.SalesTaxCodeRef_ListID)
                                sql = sql & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                            End If

                            If (itemReceip.SalesTaxCodeRef_FullName <> "") Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemReceip.SalesTaxCodeRef_FullName)
                                sql = sql & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                            End If

                            ' ExternalGUID is sent as a plain string, not parsed as a Guid, so its
                            ' format is not checked here.
                            If (itemReceip.ExternalGUID <> "") Then
                                .Parameters.AddWithValue("@ExternalGUID", itemReceip.ExternalGUID)
                                sql = sql & ",ExternalGUID=@ExternalGUID"
                            End If

                            ' The custom fields all follow one pattern, numbered 1 to 15. Adding
                            ' another needs a matching If, parameter and SET entry here, and a
                            ' matching entry in the insert branch and in each child INSERT that
                            ' lists custom fields.
                            If (itemReceip.CustomField1 <> "") Then
                                .Parameters.AddWithValue("@CustomField1", itemReceip.CustomField1)
                            Else
                                .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField1=@CustomField1"

                            ' Each custom field is cleared independently. A record that fills only
                            ' CustomField1 sets the other fourteen columns to NULL.
                            If (itemReceip.CustomField2 <> "") Then
                                .Parameters.AddWithValue("@CustomField2", itemReceip.CustomField2)
                            Else
                                .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField2=@CustomField2"

                            If (itemReceip.CustomField3 <> "") Then
                                .Parameters.AddWithValue("@CustomField3", itemReceip.CustomField3)
                            Else
                                .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField3=@CustomField3"

                            If (itemReceip.CustomField4 <> "") Then
                                .Parameters.AddWithValue("@CustomField4", itemReceip.CustomField4)
                            Else
                                .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField4=@CustomField4"

                            If (itemReceip.CustomField5 <> "") Then
                                .Parameters.AddWithValue("@CustomField5", itemReceip.CustomField5)
                            Else
                                .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField5=@CustomField5"

                            If (itemReceip.CustomField6 <> "") Then
                                .Parameters.AddWithValue("@CustomField6", itemReceip.CustomField6)
                            Else
                                .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField6=@CustomField6"

                            If (itemReceip.CustomField7 <> "") Then
                                .Parameters.AddWithValue("@CustomField7", itemReceip.CustomField7)
                            Else
                                .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField7=@CustomField7"

                            If (itemReceip.CustomField8 <> "") Then
                                .Parameters.AddWithValue("@CustomField8", itemReceip.CustomField8)
                            Else
                                .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField8=@CustomField8"

                            If (itemReceip.CustomField9 <> "") Then
                                .Parameters.AddWithValue("@CustomField9", itemReceip.CustomField9)
                            Else
                                .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField9=@CustomField9"

                            If (itemReceip.CustomField10 <> "") Then
                                .Parameters.AddWithValue("@CustomField10", itemReceip.CustomField10)
                            Else
                                .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField10=@CustomField10"

                            If (itemReceip.CustomField11 <> "") Then
                                .Parameters.AddWithValue("@CustomField11", itemReceip.CustomField11)
                            Else
                                .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField11=@CustomField11"

                            If (itemReceip.CustomField12 <> "") Then
                                .Parameters.AddWithValue("@CustomField12", itemReceip.CustomField12)
                            Else
                                .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField12=@CustomField12"

                            If (itemReceip.CustomField13 <> "") Then
                                .Parameters.AddWithValue("@CustomField13", itemReceip.CustomField13)
                            Else
                                .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField13=@CustomField13"

                            If (itemReceip.CustomField14 <> "") Then
                                .Parameters.AddWithValue("@CustomField14", itemReceip.CustomField14)
                            Else
                                .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField14=@CustomField14"

                            If (itemReceip.CustomField15 <> "") Then
                                .Parameters.AddWithValue("@CustomField15", itemReceip.CustomField15)
                            Else
                                .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                            End If
                            sql = sql & ",CustomField15=@CustomField15"

                            ' UserData is written only when present. A value already kept in the
                            ' database is not wiped by a fetched record that carries none.
                            If (itemReceip.UserData <> "") Then
                                .Parameters.AddWithValue("@UserData", itemReceip.UserData)
                                sql = sql & ",UserData=@UserData"
                            End If

                            ' LSData records how the source timestamps relate. Equal created and
                            ' modified times give "QBAdded". A created time earlier than the
                            ' modified time gives "QBUpdated". For example, created 10:00 and
                            ' modified 10:00 gives QBAdded, while created 10:00 and modified 10:05
                            ' gives QBUpdated. When the created time is later, LSData is not
                            ' assigned and the stored value stays as it was.
                            If (gSetLSDataQBAddedQBUpdated) Then
                                ' DateTime.Parse throws on an empty or unparseable string. With
                                ' this flag on, both TimeCreated and TimeModified must hold valid
                                ' dates, or the record ends in the Catch below and is not written.
                                If (DateTime.Compare(DateTime.Parse(itemReceip.TimeCreated), DateTime.Parse(itemReceip.TimeModified)) = 0) Then
                                    ' The LSData parameter name is shared by both branches, and
                                    ' only one of them can run for a record, so it is never added
                                    ' twice.
                                    .Parameters.AddWithValue("@LSData", "QBAdded")
                                    sql = sql & ",LSData=@LSData"
                                ElseIf (DateTime.Compare(DateTime.Parse(itemReceip.TimeCreated), DateTime.Parse(itemReceip.TimeModified)) < 0) Then
                                    ' This branch covers a created time strictly earlier than the
                                    ' modified time. For example, created 09:00 and modified 09:01
                                    ' gives a negative Compare result and stores QBUpdated.
                                    .Parameters.AddWithValue("@LSData", "QBUpdated")
                                    sql = sql & ",LSData=@LSData"
                                End If
                            End If

                            ' Without TimeCreated the SET list would start with a comma.
                            sql = sql.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")

                            ' The update is keyed on the same TxnID column that the count lookup
                            ' matched.
                            If (itemReceip.TxnID <> "") Then
                                ' The TxnID parameter is added in the same step as the WHERE
                                ' clause, so the parameter list and the placeholders in the
                                ' statement stay in step.
                                .Parameters.AddWithValue("@TxnID", itemReceip.TxnID)
                                sql = sql & " WHERE TxnID=@TxnID"
                            End If

                            ' The connection, type and text are set only after every parameter is
                            ' known, so the finished statement and its parameters are attached
                            ' together.
                            .Connection = oConnSQL
                            ' CommandType.Text makes SqlClient run sql as a statement rather than
                            ' treat it as a stored procedure name. Named parameters are then
                            ' matched to placeholders by name, not by the order they were added.
                            .CommandType = CommandType.Text
                            .CommandText = sql
                        End With
                        ' No Transaction is set on the command, so each statement takes effect on
                        ' its own. oConnSQL must already be open when this runs.
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()

                        ' The counter rises only after the statement succeeds, so a failed update
                        ' is not counted.
                        gRowsUpdated = gRowsUpdated + 1
                    Else
                        ' Both lists are cleared before the INSERT is built. Otherwise text from
                        ' an earlier receipt's INSERT would still be in them.
                        subSQL2 = ""
                        subSQL3 = ""

                        ' Column names go into subSQL2 and parameter names into subSQL3 in the
                        ' same order, so the two lists always pair up. TxnID is the only entry
                        ' without a leading comma, so the lists are well formed only when TxnID is
                        ' non-empty.
                        sql = "INSERT INTO itemreceipt ( "

                        ' A fresh command is made for each statement. Parameter names repeat
                        ' safely across records, and Clear has nothing to remove.
                        commandSQL = New SqlCommand()
                        With commandSQL
                            .Parameters.Clear()

                            ' TxnID is the column the count lookup matches on, so this value is
                            ' what makes a later run find the row and take the update branch.
                            If (itemReceip.TxnID <> "") Then
                                .Parameters.AddWithValue("@TxnID", itemReceip.TxnID)
                                subSQL2 = subSQL2 & "TxnID"
                                subSQL3 = subSQL3 & "@TxnID"
                            End If

                            ' In the insert, an empty timestamp leaves the column out, and the new
                            ' row gets the column default or NULL.
                            If (itemReceip.TimeCreated <> "") Then
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itemReceip.TimeCreated))
                                subSQL2 = subSQL2 & ",TimeCreated"
                                subSQL3 = subSQL3 & ",@TimeCreated"
                            End If

                            If (itemReceip.TimeModified <> "") Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itemReceip.TimeModified))
                                subSQL2 = subSQL2 & ",TimeModified"
                                subSQL3 = subSQL3 & ",@TimeModified"
                            End If

                            ' EditSequence is inserted as text, unparsed, only when present.
                            If (itemReceip.EditSequence <> "") Then
                                .Parameters.AddWithValue("@EditSequence", itemReceip.EditSequence)
                                subSQL2 = subSQL2 & ",EditSequence"
                                subSQL3 = subSQL3 & ",@EditSequence"
                            End If

                            If (itemReceip.TxnNumber <> "") Then
                                ' The same parsing rule as in the update applies. A TxnNumber
                                ' above 2147483647 throws OverflowException, and the insert for
                                ' this record is skipped.
                                .Parameters.AddWithValue("@TxnNumber", Int32.Parse(itemReceip.TxnNumber))
                                subSQL2 = subSQL2 & ",TxnNumber"
                                subSQL3 = subSQL3 & ",@TxnNumber"
                            End If

                            ' Unlike the update, every reference field here is optional. An empty
                            ' value leaves the column out of the statement rather than sending an
                            ' explicit NULL.
                            If (itemReceip.VendorRef_ListID <> "") Then
                                .Parameters.AddWithValue("@VendorRef_ListID", itemReceip.VendorRef_ListID)
                                subSQL2 = subSQL2 & ",VendorRef_ListID"
                                subSQL3 = subSQL3 & ",@VendorRef_ListID"
                            End If

                            ' The vendor name is included independently of the vendor ID, so a row
                            ' can be created with only one of them.
                            If (itemReceip.VendorRef_FullName <> "") Then
                                .Parameters.AddWithValue("@VendorRef_FullName", itemReceip.VendorRef_FullName)
                                subSQL2 = subSQL2 & ",VendorRef_FullName"
                                subSQL3 = subSQL3 & ",@VendorRef_FullName"
                            End If

                            ' The payable-account ID goes in only when present, following the
                            ' optional rule for references in the insert.
                            If (itemReceip.APAccountRef_ListID <> "") Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", itemReceip.APAccountRef_ListID)
                                subSQL2 = subSQL2 & ",APAccountRef_ListID"
                                subSQL3 = subSQL3 & ",@APAccountRef_ListID"
                            End If

                            If (itemReceip.APAccountRef_FullName <> "") Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", itemReceip.APAccountRef_FullName)
                                subSQL2 = subSQL2 & ",APAccountRef_FullName"
                                subSQL3 = subSQL3 & ",@APAccountRef_FullName"
                            End If

                            ' TxnDate is parsed with the current culture and sent as datetime,
                            ' with the same range limit as the timestamps.
                            If (itemReceip.TxnDate <> "") Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itemReceip.TxnDate))
                                subSQL2 = subSQL2 & ",TxnDate"
                                subSQL3 = subSQL3 & ",@TxnDate"
                            End If

                            ' For example, "125.00" becomes Decimal 125.00 under a culture whose
                            ' decimal separator is a period. An empty amount leaves the column
                            ' out.
                            If (itemReceip.TotalAmount <> "") Then
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemReceip.TotalAmount))
                                subSQL2 = subSQL2 & ",TotalAmount"
                                subSQL3 = subSQL3 & ",@TotalAmount"
                            End If

                            ' The currency ID is included only when present. A receipt with no
                            ' currency gets the column default.
                            If (itemReceip.CurrencyRef_ListID <> "") Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", itemReceip.CurrencyRef_ListID)
                                subSQL2 = subSQL2 & ",CurrencyRef_ListID"
                                subSQL3 = subSQL3 & ",@CurrencyRef_ListID"
                            End If

                            If (itemReceip.CurrencyRef_FullName <> "") Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", itemReceip.CurrencyRef_FullName)
                                subSQL2 = subSQL2 & ",CurrencyRef_FullName"
                                subSQL3 = subSQL3 & ",@CurrencyRef_FullName"
                            End If

                            ' The liability-account ID follows the same optional rule as the other
                            ' references in this statement.
                            If (itemReceip.LiabilityAccountRef_ListID <> "") Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_ListID", itemReceip.LiabilityAccountRef_ListID)
                                subSQL2 = subSQL2 & ",LiabilityAccountRef_ListID"
                                subSQL3 = subSQL3 & ",@LiabilityAccountRef_ListID"
                            End If

                            If (itemReceip.LiabilityAccountRef_FullName <> "") Then
                                .Parameters.AddWithValue("@LiabilityAccountRef_FullName", itemReceip.LiabilityAccountRef_FullName)
                                subSQL2 = subSQL2 & ",LiabilityAccountRef_FullName"
                                subSQL3 = subSQL3 & ",@LiabilityAccountRef_FullName"
                            End If

                            ' ExchangeRate and TotalAmountInHomeCurrency share the Decimal parse.
                            ' Either one failing ends this receipt's insert before anything is
                            ' written.
                            If (itemReceip.ExchangeRate <> "") Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itemReceip.ExchangeRate))
                                subSQL2 = subSQL2 & ",ExchangeRate"
                                subSQL3 = subSQL3 & ",@ExchangeRate"
                            End If

                            If (itemReceip.TotalAmountInHomeCurrency <> "") Then
                                .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(itemReceip.TotalAmountInHomeCurrency))
                                subSQL2 = subSQL2 & ",TotalAmountInHomeCurrency"
                                subSQL3 = subSQL3 & ",@TotalAmountInHomeCurrency"
                            End If

                            ' RefNumber is inserted as text, so leading zeros and letters are kept
                            ' exactly.
                            If (itemReceip.RefNumber <> "") Then
                                .Parameters.AddWithValue("@RefNumber", itemReceip.RefNumber)
                                subSQL2 = subSQL2 & ",RefNumber"
                                subSQL3 = subSQL3 & ",@RefNumber"
                            End If

                            If (itemReceip.Memo <> "") Then
                                .Parameters.AddWithValue("@FooMemo", itemReceip.Memo)
                                ' Memo is bracketed in the column list. The parameter is named
                                ' @FooMemo, and the name only has to match between the two lists.
                                subSQL2 = subSQL2 & ",[Memo]"
                                subSQL3 = subSQL3 & ",@FooMemo"
                            End If

                            ' The parsed Boolean is inserted as bit. Text other than True or False
                            ' throws before the statement runs.
                            If (itemReceip.IsTaxIncluded <> "") Then
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itemReceip.IsTaxIncluded))
                                subSQL2 = subSQL2 & ",IsTaxIncluded"
                                subSQL3 = subSQL3 & ",@IsTaxIncluded"
                            End If

                            ' The sales-tax code ID and name are each included only when
                            ' non-empty.
                            If (itemReceip.SalesTaxCodeRef_ListID <> "") Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemReceip.SalesTaxCodeRef_ListID)
                                subSQL2 = subSQL2 & ",SalesTaxCodeRef_ListID"
                                subSQL3 = subSQL3 & ",@SalesTaxCodeRef_ListID"
                            End If

                            If (itemReceip.SalesTaxCodeRef_FullName <> "") Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemReceip.SalesTaxCodeRef_FullName)
                                subSQL2 = subSQL2 & ",SalesTaxCodeRef_FullName"
                                subSQL3 = subSQL3 & ",@SalesTaxCodeRef_FullName"
                            End If

                            ' ExternalGUID is also written to the items table in the last pass, so
                            ' the same value appears in both places when present.
                            If (itemReceip.ExternalGUID <> "") Then
                                .Parameters.AddWithValue("@ExternalGUID", itemReceip.ExternalGUID)
                                subSQL2 = subSQL2 & ",ExternalGUID"
                                subSQL3 = subSQL3 & ",@ExternalGUID"
                            End If

                            ' Unlike the fields above, the custom fields are always listed. An
                            ' empty value inserts an explicit NULL, which overrides any default
                            ' defined on the column. Fields left out of the lists get the column
                            ' default or NULL.
                            If (itemReceip.CustomField1 <> "") Then
                                .Parameters.AddWithValue("@CustomField1", itemReceip.CustomField1)
                            Else
                                .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                            End If
                            ' The column and placeholder are appended outside the If, so both
                            ' lists always gain all fifteen custom-field entries, whatever their
                            ' values.
                            subSQL2 = subSQL2 & ",CustomField1"
                            subSQL3 = subSQL3 & ",@CustomField1"

                            If (itemReceip.CustomField2 <> "") Then
                                .Parameters.AddWithValue("@CustomField2", itemReceip.CustomField2)
                            Else
                                .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField2"
                            subSQL3 = subSQL3 & ",@CustomField2"

                            If (itemReceip.CustomField3 <> "") Then
                                .Parameters.AddWithValue("@CustomField3", itemReceip.CustomField3)
                            Else
                                .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField3"
                            subSQL3 = subSQL3 & ",@CustomField3"

                            If (itemReceip.CustomField4 <> "") Then
                                .Parameters.AddWithValue("@CustomField4", itemReceip.CustomField4)
                            Else
                                .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField4"
                            subSQL3 = subSQL3 & ",@CustomField4"

                            If (itemReceip.CustomField5 <> "") Then
                                .Parameters.AddWithValue("@CustomField5", itemReceip.CustomField5)
                            Else
                                .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField5"
                            subSQL3 = subSQL3 & ",@CustomField5"

                            If (itemReceip.CustomField6 <> "") Then
                                .Parameters.AddWithValue("@CustomField6", itemReceip.CustomField6)
                            Else
                                .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField6"
                            subSQL3 = subSQL3 & ",@CustomField6"

                            If (itemReceip.CustomField7 <> "") Then
                                .Parameters.AddWithValue("@CustomField7", itemReceip.CustomField7)
                            Else
                                .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField7"
                            subSQL3 = subSQL3 & ",@CustomField7"

                            If (itemReceip.CustomField8 <> "") Then
                                .Parameters.AddWithValue("@CustomField8", itemReceip.CustomField8)
                            Else
                                .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField8"
                            subSQL3 = subSQL3 & ",@CustomField8"

                            If (itemReceip.CustomField9 <> "") Then
                                .Parameters.AddWithValue("@CustomField9", itemReceip.CustomField9)
                            Else
                                .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField9"
                            subSQL3 = subSQL3 & ",@CustomField9"

                            If (itemReceip.CustomField10 <> "") Then
                                .Parameters.AddWithValue("@CustomField10", itemReceip.CustomField10)
                            Else
                                .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField10"
                            subSQL3 = subSQL3 & ",@CustomField10"

                            If (itemReceip.CustomField11 <> "") Then
                                .Parameters.AddWithValue("@CustomField11", itemReceip.CustomField11)
                            Else
                                .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField11"
                            subSQL3 = subSQL3 & ",@CustomField11"

                            If (itemReceip.CustomField12 <> "") Then
                                .Parameters.AddWithValue("@CustomField12", itemReceip.CustomField12)
                            Else
                                .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField12"
                            subSQL3 = subSQL3 & ",@CustomField12"

                            If (itemReceip.CustomField13 <> "") Then
                                .Parameters.AddWithValue("@CustomField13", itemReceip.CustomField13)
                            Else
                                .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField13"
                            subSQL3 = subSQL3 & ",@CustomField13"

                            If (itemReceip.CustomField14 <> "") Then
                                .Parameters.AddWithValue("@CustomField14", itemReceip.CustomField14)
                            Else
                                .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField14"
                            subSQL3 = subSQL3 & ",@CustomField14"

                            If (itemReceip.CustomField15 <> "") Then
                                .Parameters.AddWithValue("@CustomField15", itemReceip.CustomField15)
                            Else
                                .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                            End If
                            subSQL2 = subSQL2 & ",CustomField15"
                            subSQL3 = subSQL3 & ",@CustomField15"

                            ' UserData is included only when present. Otherwise the new row gets
                            ' the column default.
                            If (itemReceip.UserData <> "") Then
                                .Parameters.AddWithValue("@UserData", itemReceip.UserData)
                                subSQL2 = subSQL2 & ",UserData"
                                subSQL3 = subSQL3 & ",@UserData"
                            End If

                            ' This follows the same rule as in the update. When the created time
                            ' is later than the modified time, LSData is left out of the insert
                            ' and the column takes its default.
                            If (gSetLSDataQBAddedQBUpdated) Then
                                If (DateTime.Compare(DateTime.Parse(itemReceip.TimeCreated), DateTime.Parse(itemReceip.TimeModified)) = 0) Then
                                    ' When created and modified times are equal, the row is marked
                                    ' QBAdded, the same marker the update branch uses for that
                                    ' case.
                                    .Parameters.AddWithValue("@LSData", "QBAdded")
                                    subSQL2 = subSQL2 & ",LSData"
                                    subSQL3 = subSQL3 & ",@LSData"
                                ElseIf (DateTime.Compare(DateTime.Parse(itemReceip.TimeCreated), DateTime.Parse(itemReceip.TimeModified)) < 0) Then
                                    .Parameters.AddWithValue("@LSData", "QBUpdated")
                                    subSQL2 = subSQL2 & ",LSData"
                                    subSQL3 = subSQL3 & ",@LSData"
                                End If
                            End If

                            ' The statement takes the form "INSERT INTO itemreceipt (
                            ' TxnID,TimeCreated,... ) VALUES ( @TxnID,@TimeCreated,... )", with
                            ' the lists in matching order.
                            sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = sql
                        End With
                        ' Any database error from this statement is thrown as SqlException and
                        ' handled by the per-receipt Catch below.
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()

                        ' The counter rises only after the statement succeeds, so a failed insert
                        ' is not counted.
                        gRowsAdded = gRowsAdded + 1
                    End If

                    ' The first argument is the number of rows processed and the second is the
                    ' total. For example, 3 added and 2 updated out of 10 reports (5, 10).
                    ' gRowsAdded and gRowsUpdated are shared globals, so the count continues from
                    ' whatever values they held before this call.
                    RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                    ' Child totals grow only after the header statement succeeds, because a throw
                    ' skips these lines. They serve as the denominator in the ChildRecordEvent
                    ' calls of the passes below.
                    linkedTxnCount = linkedTxnCount + itemReceip.linkedTxnList.Count
                    expenseLineRetCount = expenseLineRetCount + itemReceip.expenseLineRetList.Count
                    itemLineRetCount = itemLineRetCount + itemReceip.itemLineRetList.Count
                    itemGroupLineRetCount = itemGroupLineRetCount + itemReceip.itemGroupLineRetList.Count
                Catch ex As Exception
                    ' In VB, a Nothing TxnID concatenates as an empty string, so building this
                    ' message does not throw.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & itemReceip.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                    ' NewError is called with the table name and a step label, and the loop then
                    ' moves on to the next receipt.
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                End Try
            Next
        Finally
        End Try

        ' The child tables are filled only when this setting is on. Each table gets its own pass
        ' over the list, and in each pass a Try/Catch wraps each receipt.
        If (gSupportSubTablesPopulate = True) Then
            ' Each of the four child passes sits in its own Try with an empty Finally, so only the
            ' inner per-receipt Try handles errors.
            Try
                ' This pass starts over at the first receipt. Each receipt is therefore visited
                ' once per child table, not once overall.
                For Each itemReceip As ItemReceipt In _itemReceiptList
                    ' A receipt whose linked-transaction list is empty only has the rows already
                    ' stored for it deleted.
                    If (itemReceip.linkedTxnList.Count > 0) Then
                        Try
                            ' Cancellation is checked once per receipt, not per line. Return
                            ' leaves the whole method, so the later child passes and the items
                            ' registration do not run for any receipt.
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Return
                            End If

                            ' The existing rows are removed first and then every fetched line is
                            ' inserted again, so the table mirrors the fetched list instead of
                            ' being merged with it. The delete and the inserts are separate
                            ' statements with no transaction. If an insert fails, the delete and
                            ' the lines inserted before the failure remain.
                            DeleteChildRecordFromDB("linkedtxnret", itemReceip.TxnID)

                            ' ChildTableEvent names the table being written. It is raised once per
                            ' receipt that has links, after the delete and before the first
                            ' insert.
                            RaiseEvent ChildTableEvent("LinkedTxn")
                            ' The status text is raised once per receipt that has links, so a list
                            ' of 40 such receipts raises it 40 times.
                            RaiseEvent StatusEvent("Sending to database: " & "LinkedTxn")

                            ' The counter is declared inside the receipt's Try, so it restarts for
                            ' each receipt. For two receipts with 3 and 2 links and a total of 5,
                            ' the events are (1,5), (2,5), (3,5), (1,5), (2,5).
                            Dim linkedTxnRecCount As Long = 0
                            For Each linkedTxn As LinkedTxn In itemReceip.linkedTxnList
                                linkedTxnRecCount = linkedTxnRecCount + 1
                                ' The first argument counts lines within the current receipt. The
                                ' second is the total gathered across all receipts in the header
                                ' pass.
                                RaiseEvent ChildRecordEvent(linkedTxnRecCount, linkedTxnCount)

                                ' The lists are cleared per line, so each linked transaction gets
                                ' its own INSERT text.
                                subSQL2 = ""
                                subSQL3 = ""

                                sql = "INSERT INTO linkedtxnret ( "

                                ' A new command is made per line, so the previous line's
                                ' parameters are never carried over.
                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()

                                    ' The TxnID written here is the linked transaction's own ID,
                                    ' not the receipt's. The receipt's ID is not written by this
                                    ' statement, and PARENT_IDKEY is written only when present.
                                    If (linkedTxn.TxnID <> "") Then
                                        .Parameters.AddWithValue("@TxnID", linkedTxn.TxnID)
                                        subSQL2 = subSQL2 & "TxnID"
                                        subSQL3 = subSQL3 & "@TxnID"
                                    End If

                                    ' TxnType is stored exactly as received.
                                    ' HandlesDeletedTxnFromQB reads these rows back and compares
                                    ' TxnType with "PurchaseOrder", so the stored text must keep
                                    ' that exact spelling.
                                    If (linkedTxn.TxnType <> "") Then
                                        .Parameters.AddWithValue("@TxnType", linkedTxn.TxnType)
                                        subSQL2 = subSQL2 & ",TxnType"
                                        subSQL3 = subSQL3 & ",@TxnType"
                                    End If

                                    ' The link date uses the same culture-dependent DateTime parse
                                    ' as the header dates.
                                    If (linkedTxn.TxnDate <> "") Then
                                        .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxn.TxnDate))
                                        subSQL2 = subSQL2 & ",TxnDate"
                                        subSQL3 = subSQL3 & ",@TxnDate"
                                    End If

                                    ' The linked transaction's RefNumber is stored as text and
                                    ' left out when empty.
                                    If (linkedTxn.RefNumber <> "") Then
                                        .Parameters.AddWithValue("@RefNumber", linkedTxn.RefNumber)
                                        subSQL2 = subSQL2 & ",RefNumber"
                                        subSQL3 = subSQL3 & ",@RefNumber"
                                    End If

                                    ' LinkType is stored as received, with no check on its value.
                                    If (linkedTxn.LinkType <> "") Then
                                        .Parameters.AddWithValue("@LinkType", linkedTxn.LinkType)
                                        subSQL2 = subSQL2 & ",LinkType"
                                        subSQL3 = subSQL3 & ",@LinkType"
                                    End If

                                    ' The link amount is parsed to Decimal. Unparseable text
                                    ' throws, and the remaining links of this receipt are skipped.
                                    If (linkedTxn.Amount <> "") Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxn.Amount))
                                        subSQL2 = subSQL2 & ",Amount"
                                        subSQL3 = subSQL3 & ",@Amount"
                                    End If

                                    ' PARENT_IDKEY is included only when non-empty. Otherwise the
                                    ' column takes its default.
                                    If (linkedTxn.PARENT_IDKEY <> "") Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxn.PARENT_IDKEY)
                                        subSQL2 = subSQL2 & ",PARENT_IDKEY"
                                        subSQL3 = subSQL3 & ",@PARENT_IDKEY"
                                    End If

                                    ' A SeqNum of -1 means no sequence number, and the column is
                                    ' then left out. The value is sent as text, and SQL Server
                                    ' converts it to the column's type.
                                    If (linkedTxn.SeqNum <> -1) Then
                                        ' Only -1 is treated as absent. Any other value, including
                                        ' 0, is written.
                                        .Parameters.AddWithValue("@SeqNum", linkedTxn.SeqNum.ToString)
                                        subSQL2 = subSQL2 & ",SeqNum"
                                        subSQL3 = subSQL3 & ",@SeqNum"
                                    End If

                                    ' A TxnID with no leading comma starts the column list, so the
                                    ' statement is well formed only when the linked transaction
                                    ' has a TxnID.
                                    sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next

                            ' An empty name tells listeners that this receipt's child table is
                            ' done.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' sql holds the last INSERT text built. Lines inserted before the
                            ' failure stay in linkedtxnret.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & itemReceip.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                            ' After this call the loop continues with the next receipt, so one bad
                            ' link does not stop other receipts' links.
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                        End Try
                    Else
                        ' This delete sits outside the per-receipt Try. If it throws, the
                        ' exception passes through the empty Finally and leaves the method, and
                        ' the later passes do not run.
                        DeleteChildRecordFromDB("linkedtxnret", itemReceip.TxnID)
                    End If
                Next
            Finally
            End Try

            ' The expense pass repeats the linked-transaction pattern: a delete per receipt, one
            ' INSERT per line, then an empty ChildTableEvent.
            Try
                For Each itemReceip As ItemReceipt In _itemReceiptList
                    ' A receipt with no expense lines goes to the Else branch, which only deletes
                    ' the stored rows.
                    If (itemReceip.expenseLineRetList.Count > 0) Then
                        Try
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Return
                            End If

                            ' This has the same rewrite rule as the linked transactions. Rows are
                            ' deleted by the receipt's TxnID only when fetched expense lines
                            ' exist.
                            DeleteChildRecordFromDB("expenselineret", itemReceip.TxnID)

                            ' The table name is raised once per receipt that has expense lines,
                            ' after its old rows are deleted.
                            RaiseEvent ChildTableEvent("ExpenseLineRet")
                            RaiseEvent StatusEvent("Sending to database: " & "ExpenseLineRet")

                            ' This counter restarts at 0 for each receipt, like the one in the
                            ' linked-transaction pass.
                            Dim expenseLineRetRecCount As Long = 0
                            For Each expenseLineRet As ExpenseLineRet In itemReceip.expenseLineRetList
                                expenseLineRetRecCount = expenseLineRetRecCount + 1
                                ' Progress is reported as the line number within this receipt
                                ' against the expense-line total across the list.
                                RaiseEvent ChildRecordEvent(expenseLineRetRecCount, expenseLineRetCount)

                                ' The lists are cleared for every expense line, so each INSERT is
                                ' built from scratch.
                                subSQL2 = ""
                                subSQL3 = ""

                                sql = "INSERT INTO expenselineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()

                                    ' TxnLineID starts the column list without a comma, so it must
                                    ' be non-empty for a valid statement.
                                    If (expenseLineRet.TxnLineID <> "") Then
                                        ' A line with an empty TxnLineID produces a column list
                                        ' that starts with a comma. That statement fails, and the
                                        ' rest of the receipt's expense lines are skipped.
                                        .Parameters.AddWithValue("@TxnLineID", expenseLineRet.TxnLineID)
                                        subSQL2 = subSQL2 & "TxnLineID"
                                        subSQL3 = subSQL3 & "@TxnLineID"
                                    End If

                                    ' The account ID and name are included independently, each
                                    ' only when non-empty.
                                    If (expenseLineRet.AccountRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@AccountRef_ListID", expenseLineRet.AccountRef_ListID)
                                        subSQL2 = subSQL2 & ",AccountRef_ListID"
                                        subSQL3 = subSQL3 & ",@AccountRef_ListID"
                                    End If

                                    If (expenseLineRet.AccountRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@AccountRef_FullName", expenseLineRet.AccountRef_FullName)
                                        subSQL2 = subSQL2 & ",AccountRef_FullName"
                                        subSQL3 = subSQL3 & ",@AccountRef_FullName"
                                    End If

                                    ' The expense amount is parsed with the current culture, so
                                    ' "10.5" and "10,5" read differently depending on the
                                    ' machine's settings.
                                    If (expenseLineRet.Amount <> "") Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLineRet.Amount))
                                        subSQL2 = subSQL2 & ",Amount"
                                        subSQL3 = subSQL3 & ",@Amount"
                                    End If

                                    ' As in the header table, Memo is bracketed, and its parameter
                                    ' name only needs to match between the two lists.
                                    If (expenseLineRet.Memo <> "") Then
                                        .Parameters.AddWithValue("@FooMemo", expenseLineRet.Memo)
                                        subSQL2 = subSQL2 & ",[Memo]"
                                        subSQL3 = subSQL3 & ",@FooMemo"
                                    End If

                                    ' The customer reference is optional. Empty values leave both
                                    ' columns to their defaults.
                                    If (expenseLineRet.CustomerRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", expenseLineRet.CustomerRef_ListID)
                                        subSQL2 = subSQL2 & ",CustomerRef_ListID"
                                        subSQL3 = subSQL3 & ",@CustomerRef_ListID"
                                    End If

                                    If (expenseLineRet.CustomerRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", expenseLineRet.CustomerRef_FullName)
                                        subSQL2 = subSQL2 & ",CustomerRef_FullName"
                                        subSQL3 = subSQL3 & ",@CustomerRef_FullName"
                                    End If

                                    ' The class ID and name are tested separately and written only
                                    ' when present.
                                    If (expenseLineRet.ClassRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", expenseLineRet.ClassRef_ListID)
                                        subSQL2 = subSQL2 & ",ClassRef_ListID"
                                        subSQL3 = subSQL3 & ",@ClassRef_ListID"
                                    End If

                                    If (expenseLineRet.ClassRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", expenseLineRet.ClassRef_FullName)
                                        subSQL2 = subSQL2 & ",ClassRef_FullName"
                                        subSQL3 = subSQL3 & ",@ClassRef_FullName"
                                    End If

                                    ' The sales-tax code on an expense line is optional, just like
                                    ' on the header in the insert branch.
                                    If (expenseLineRet.SalesTaxCodeRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLineRet.SalesTaxCodeRef_ListID)
                                        subSQL2 = subSQL2 & ",SalesTaxCodeRef_ListID"
                                        subSQL3 = subSQL3 & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If (expenseLineRet.SalesTaxCodeRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLineRet.SalesTaxCodeRef_FullName)
                                        subSQL2 = subSQL2 & ",SalesTaxCodeRef_FullName"
                                        subSQL3 = subSQL3 & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' BillableStatus is stored as text without any check on its
                                    ' value.
                                    If (expenseLineRet.BillableStatus <> "") Then
                                        .Parameters.AddWithValue("@BillableStatus", expenseLineRet.BillableStatus)
                                        subSQL2 = subSQL2 & ",BillableStatus"
                                        subSQL3 = subSQL3 & ",@BillableStatus"
                                    End If

                                    ' The sales-rep reference is included only when non-empty.
                                    If (expenseLineRet.SalesRepRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLineRet.SalesRepRef_ListID)
                                        subSQL2 = subSQL2 & ",SalesRepRef_ListID"
                                        subSQL3 = subSQL3 & ",@SalesRepRef_ListID"
                                    End If

                                    If (expenseLineRet.SalesRepRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLineRet.SalesRepRef_FullName)
                                        subSQL2 = subSQL2 & ",SalesRepRef_FullName"
                                        subSQL3 = subSQL3 & ",@SalesRepRef_FullName"
                                    End If

                                    ' The custom fields are always listed, with NULL written
                                    ' explicitly when empty.
                                    If (expenseLineRet.CustomField1 <> "") Then
                                        .Parameters.AddWithValue("@CustomField1", expenseLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    ' Appending the column outside the If guarantees that the
                                    ' column list and placeholder list both contain every custom
                                    ' field.
                                    subSQL2 = subSQL2 & ",CustomField1"
                                    subSQL3 = subSQL3 & ",@CustomField1"

                                    If (expenseLineRet.CustomField2 <> "") Then
                                        .Parameters.AddWithValue("@CustomField2", expenseLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField2"
                                    subSQL3 = subSQL3 & ",@CustomField2"

                                    If (expenseLineRet.CustomField3 <> "") Then
                                        .Parameters.AddWithValue("@CustomField3", expenseLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField3"
                                    subSQL3 = subSQL3 & ",@CustomField3"

                                    If (expenseLineRet.CustomField4 <> "") Then
                                        .Parameters.AddWithValue("@CustomField4", expenseLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField4"
                                    subSQL3 = subSQL3 & ",@CustomField4"

                                    If (expenseLineRet.CustomField5 <> "") Then
                                        .Parameters.AddWithValue("@CustomField5", expenseLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField5"
                                    subSQL3 = subSQL3 & ",@CustomField5"

                                    If (expenseLineRet.CustomField6 <> "") Then
                                        .Parameters.AddWithValue("@CustomField6", expenseLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField6"
                                    subSQL3 = subSQL3 & ",@CustomField6"

                                    If (expenseLineRet.CustomField7 <> "") Then
                                        .Parameters.AddWithValue("@CustomField7", expenseLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField7"
                                    subSQL3 = subSQL3 & ",@CustomField7"

                                    If (expenseLineRet.CustomField8 <> "") Then
                                        .Parameters.AddWithValue("@CustomField8", expenseLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField8"
                                    subSQL3 = subSQL3 & ",@CustomField8"

                                    If (expenseLineRet.CustomField9 <> "") Then
                                        .Parameters.AddWithValue("@CustomField9", expenseLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField9"
                                    subSQL3 = subSQL3 & ",@CustomField9"

                                    If (expenseLineRet.CustomField10 <> "") Then
                                        .Parameters.AddWithValue("@CustomField10", expenseLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField10"
                                    subSQL3 = subSQL3 & ",@CustomField10"

                                    If (expenseLineRet.CustomField11 <> "") Then
                                        .Parameters.AddWithValue("@CustomField11", expenseLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField11"
                                    subSQL3 = subSQL3 & ",@CustomField11"

                                    If (expenseLineRet.CustomField12 <> "") Then
                                        .Parameters.AddWithValue("@CustomField12", expenseLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField12"
                                    subSQL3 = subSQL3 & ",@CustomField12"

                                    If (expenseLineRet.CustomField13 <> "") Then
                                        .Parameters.AddWithValue("@CustomField13", expenseLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField13"
                                    subSQL3 = subSQL3 & ",@CustomField13"

                                    If (expenseLineRet.CustomField14 <> "") Then
                                        .Parameters.AddWithValue("@CustomField14", expenseLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField14"
                                    subSQL3 = subSQL3 & ",@CustomField14"

                                    If (expenseLineRet.CustomField15 <> "") Then
                                        .Parameters.AddWithValue("@CustomField15", expenseLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField15"
                                    subSQL3 = subSQL3 & ",@CustomField15"

                                    ' PARENT_IDKEY is optional, as in the linked-transaction rows.
                                    If (expenseLineRet.PARENT_IDKEY <> "") Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", expenseLineRet.PARENT_IDKEY)
                                        subSQL2 = subSQL2 & ",PARENT_IDKEY"
                                        subSQL3 = subSQL3 & ",@PARENT_IDKEY"
                                    End If

                                    ' A SeqNum of -1 means there is no sequence number. The value
                                    ' is passed as text.
                                    If (expenseLineRet.SeqNum <> -1) Then
                                        ' Only -1 is skipped, so a SeqNum of 0 is stored as "0".
                                        .Parameters.AddWithValue("@SeqNum", expenseLineRet.SeqNum.ToString)
                                        subSQL2 = subSQL2 & ",SeqNum"
                                        subSQL3 = subSQL3 & ",@SeqNum"
                                    End If

                                    ' The finished statement has the form "INSERT INTO
                                    ' expenselineret ( TxnLineID,... ) VALUES ( @TxnLineID,... )",
                                    ' with the two lists in matching order.
                                    sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' Each expense line is its own statement and takes effect at once.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next

                            ' The empty table name is raised only when every line of this receipt
                            ' was inserted. A throw skips it.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' Only this receipt's expense lines are affected. The delete and any
                            ' lines inserted before the failure remain.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & itemReceip.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                            ' The loop then moves to the next receipt's expense lines.
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                        End Try
                    Else
                        ' As in the linked-transaction pass, this delete is outside the
                        ' per-receipt Try. An exception here ends the method.
                        DeleteChildRecordFromDB("expenselineret", itemReceip.TxnID)
                    End If
                Next
            Finally
            End Try

            ' The item-line pass runs before the group pass. The component lines that the group
            ' pass adds to itemlineret are therefore written after this pass's deletes.
            Try
                For Each itemReceip As ItemReceipt In _itemReceiptList
                    ' Receipts with no ordinary item lines fall to the Else branch and only have
                    ' their stored item-line rows deleted.
                    If (itemReceip.itemLineRetList.Count > 0) Then
                        Try
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Return
                            End If

                            ' Item lines are deleted by the receipt's TxnID in this pass. The
                            ' group pass below runs later and inserts group component lines into
                            ' the same table.
                            DeleteChildRecordFromDB("itemlineret", itemReceip.TxnID)

                            ' The table name event marks the start of this receipt's item lines.
                            RaiseEvent ChildTableEvent("ItemLineRet")
                            RaiseEvent StatusEvent("Sending to database: " & "ItemLineRet")

                            ' The line counter is local to the receipt, so progress restarts at 1
                            ' for each receipt.
                            Dim itemLineRetRecCount As Long = 0
                            For Each itemLineRet As ItemLineRet In itemReceip.itemLineRetList
                                itemLineRetRecCount = itemLineRetRecCount + 1
                                ' Progress is reported as the line number within this receipt
                                ' against the item-line total across the list.
                                RaiseEvent ChildRecordEvent(itemLineRetRecCount, itemLineRetCount)

                                ' The column and placeholder lists are rebuilt for every item
                                ' line.
                                subSQL2 = ""
                                subSQL3 = ""

                                sql = "INSERT INTO itemlineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()

                                    ' TxnLineID opens the column list without a comma, so it must
                                    ' be non-empty.
                                    If (itemLineRet.TxnLineID <> "") Then
                                        ' TxnLineID is sent as text and opens the column list.
                                        .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                        subSQL2 = subSQL2 & "TxnLineID"
                                        subSQL3 = subSQL3 & "@TxnLineID"
                                    End If

                                    ' RefreshFromQB and HandlesDeletedTxnFromQB read
                                    ' ItemRef_ListID back from itemlineret to fill
                                    ' gTxnLineItemIDKEY. When the value is present, it must be
                                    ' stored here for those reads to find it.
                                    If (itemLineRet.ItemRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                        subSQL2 = subSQL2 & ",ItemRef_ListID"
                                        subSQL3 = subSQL3 & ",@ItemRef_ListID"
                                    End If

                                    ' The item name is included independently of the item ID.
                                    If (itemLineRet.ItemRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                        subSQL2 = subSQL2 & ",ItemRef_FullName"
                                        subSQL3 = subSQL3 & ",@ItemRef_FullName"
                                    End If

                                    ' The sales-rep reference on a line is optional.
                                    If (itemLineRet.SalesRepRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                        subSQL2 = subSQL2 & ",SalesRepRef_ListID"
                                        subSQL3 = subSQL3 & ",@SalesRepRef_ListID"
                                    End If

                                    If (itemLineRet.SalesRepRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                        subSQL2 = subSQL2 & ",SalesRepRef_FullName"
                                        subSQL3 = subSQL3 & ",@SalesRepRef_FullName"
                                    End If

                                    ' The inventory-site ID and name are each written only when
                                    ' present.
                                    If (itemLineRet.InvSiteRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                        subSQL2 = subSQL2 & ",InvSiteRef_ListID"
                                        subSQL3 = subSQL3 & ",@InvSiteRef_ListID"
                                    End If

                                    If (itemLineRet.InvSiteRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                        subSQL2 = subSQL2 & ",InvSiteRef_FullName"
                                        subSQL3 = subSQL3 & ",@InvSiteRef_FullName"
                                    End If

                                    ' The site-location reference follows the same optional rule
                                    ' as the site.
                                    If (itemLineRet.InvSiteLocRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                        subSQL2 = subSQL2 & ",InvSiteLocRef_ListID"
                                        subSQL3 = subSQL3 & ",@InvSiteLocRef_ListID"
                                    End If

                                    If (itemLineRet.InvSiteLocRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                        subSQL2 = subSQL2 & ",InvSiteLocRef_FullName"
                                        subSQL3 = subSQL3 & ",@InvSiteLocRef_FullName"
                                    End If

                                    ' SerialNumber is stored as text when present.
                                    If (itemLineRet.SerialNumber <> "") Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                        subSQL2 = subSQL2 & ",SerialNumber"
                                        subSQL3 = subSQL3 & ",@SerialNumber"
                                    End If

                                    ' LotNumber is stored as text when present, independently of
                                    ' SerialNumber.
                                    If (itemLineRet.LotNumber <> "") Then
                                        .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                        subSQL2 = subSQL2 & ",LotNumber"
                                        subSQL3 = subSQL3 & ",@LotNumber"
                                    End If

                                    ' The parameter name @FooDesc only has to match its
                                    ' placeholder. The column itself is [Desc].
                                    If (itemLineRet.Desc <> "") Then
                                        .Parameters.AddWithValue("@FooDesc", itemLineRet.Desc)
                                        ' Desc is bracketed because DESC is a reserved keyword in
                                        ' T-SQL. Without the brackets the INSERT fails to parse.
                                        subSQL2 = subSQL2 & ",[Desc]"
                                        subSQL3 = subSQL3 & ",@FooDesc"
                                    End If

                                    If (itemLineRet.Quantity <> "") Then
                                        ' Quantity, Cost and Amount are parsed with the current
                                        ' culture. Unparseable text throws and ends this receipt's
                                        ' item-line pass.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity))
                                        subSQL2 = subSQL2 & ",Quantity"
                                        subSQL3 = subSQL3 & ",@Quantity"
                                    End If

                                    ' UnitOfMeasure is stored as text, unparsed.
                                    If (itemLineRet.UnitOfMeasure <> "") Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                        subSQL2 = subSQL2 & ",UnitOfMeasure"
                                        subSQL3 = subSQL3 & ",@UnitOfMeasure"
                                    End If

                                    ' Cost is parsed to Decimal with the current culture.
                                    If (itemLineRet.Cost <> "") Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost))
                                        subSQL2 = subSQL2 & ",Cost"
                                        subSQL3 = subSQL3 & ",@Cost"
                                    End If

                                    ' Amount is parsed to Decimal. It is not checked against
                                    ' Quantity times Cost.
                                    If (itemLineRet.Amount <> "") Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount))
                                        subSQL2 = subSQL2 & ",Amount"
                                        subSQL3 = subSQL3 & ",@Amount"
                                    End If

                                    ' The customer reference on the line is optional.
                                    If (itemLineRet.CustomerRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                        subSQL2 = subSQL2 & ",CustomerRef_ListID"
                                        subSQL3 = subSQL3 & ",@CustomerRef_ListID"
                                    End If

                                    If (itemLineRet.CustomerRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                        subSQL2 = subSQL2 & ",CustomerRef_FullName"
                                        subSQL3 = subSQL3 & ",@CustomerRef_FullName"
                                    End If

                                    ' The class reference is included only when non-empty.
                                    If (itemLineRet.ClassRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                        subSQL2 = subSQL2 & ",ClassRef_ListID"
                                        subSQL3 = subSQL3 & ",@ClassRef_ListID"
                                    End If

                                    If (itemLineRet.ClassRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                        subSQL2 = subSQL2 & ",ClassRef_FullName"
                                        subSQL3 = subSQL3 & ",@ClassRef_FullName"
                                    End If

                                    ' The sales-tax code on the line is optional.
                                    If (itemLineRet.SalesTaxCodeRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                        subSQL2 = subSQL2 & ",SalesTaxCodeRef_ListID"
                                        subSQL3 = subSQL3 & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If (itemLineRet.SalesTaxCodeRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                        subSQL2 = subSQL2 & ",SalesTaxCodeRef_FullName"
                                        subSQL3 = subSQL3 & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' BillableStatus is stored as text without a check on its
                                    ' value.
                                    If (itemLineRet.BillableStatus <> "") Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                        subSQL2 = subSQL2 & ",BillableStatus"
                                        subSQL3 = subSQL3 & ",@BillableStatus"
                                    End If

                                    ' HandlesDeletedTxnFromQB reads LinkedTxnID back from these
                                    ' rows to collect purchase orders when a receipt is deleted.
                                    ' When present, it must be stored here.
                                    If (itemLineRet.LinkedTxnID <> "") Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                        subSQL2 = subSQL2 & ",LinkedTxnID"
                                        subSQL3 = subSQL3 & ",@LinkedTxnID"
                                    End If

                                    ' LinkedTxnLineID is stored when present, independently of
                                    ' LinkedTxnID.
                                    If (itemLineRet.LinkedTxnLineID <> "") Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                        subSQL2 = subSQL2 & ",LinkedTxnLineID"
                                        subSQL3 = subSQL3 & ",@LinkedTxnLineID"
                                    End If

                                    ' The custom fields on item lines are always listed, with NULL
                                    ' when empty, as on the header insert.
                                    If (itemLineRet.CustomField1 <> "") Then
                                        .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField1"
                                    subSQL3 = subSQL3 & ",@CustomField1"

                                    If (itemLineRet.CustomField2 <> "") Then
                                        .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField2"
                                    subSQL3 = subSQL3 & ",@CustomField2"

                                    If (itemLineRet.CustomField3 <> "") Then
                                        .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField3"
                                    subSQL3 = subSQL3 & ",@CustomField3"

                                    If (itemLineRet.CustomField4 <> "") Then
                                        .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField4"
                                    subSQL3 = subSQL3 & ",@CustomField4"

                                    If (itemLineRet.CustomField5 <> "") Then
                                        .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField5"
                                    subSQL3 = subSQL3 & ",@CustomField5"

                                    If (itemLineRet.CustomField6 <> "") Then
                                        .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField6"
                                    subSQL3 = subSQL3 & ",@CustomField6"

                                    If (itemLineRet.CustomField7 <> "") Then
                                        .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField7"
                                    subSQL3 = subSQL3 & ",@CustomField7"

                                    If (itemLineRet.CustomField8 <> "") Then
                                        .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField8"
                                    subSQL3 = subSQL3 & ",@CustomField8"

                                    If (itemLineRet.CustomField9 <> "") Then
                                        .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField9"
                                    subSQL3 = subSQL3 & ",@CustomField9"

                                    If (itemLineRet.CustomField10 <> "") Then
                                        .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField10"
                                    subSQL3 = subSQL3 & ",@CustomField10"

                                    If (itemLineRet.CustomField11 <> "") Then
                                        .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField11"
                                    subSQL3 = subSQL3 & ",@CustomField11"

                                    If (itemLineRet.CustomField12 <> "") Then
                                        .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField12"
                                    subSQL3 = subSQL3 & ",@CustomField12"

                                    If (itemLineRet.CustomField13 <> "") Then
                                        .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField13"
                                    subSQL3 = subSQL3 & ",@CustomField13"

                                    If (itemLineRet.CustomField14 <> "") Then
                                        .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField14"
                                    subSQL3 = subSQL3 & ",@CustomField14"

                                    If (itemLineRet.CustomField15 <> "") Then
                                        .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField15"
                                    subSQL3 = subSQL3 & ",@CustomField15"

                                    ' PARENT_IDKEY is written only when set.
                                    If (itemLineRet.PARENT_IDKEY <> "") Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                        subSQL2 = subSQL2 & ",PARENT_IDKEY"
                                        subSQL3 = subSQL3 & ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is written only when non-empty. Otherwise
                                    ' the column takes its default.
                                    If (itemLineRet.GroupPARENT_IDKEY <> "") Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                        subSQL2 = subSQL2 & ",GroupPARENT_IDKEY"
                                        subSQL3 = subSQL3 & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' A SeqNum of -1 means there is no sequence number. The value
                                    ' is passed as text.
                                    If (itemLineRet.SeqNum <> -1) Then
                                        ' A SeqNum of 0 is written, and only -1 is left out.
                                        .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                        subSQL2 = subSQL2 & ",SeqNum"
                                        subSQL3 = subSQL3 & ",@SeqNum"
                                    End If

                                    ' The statement has the form "INSERT INTO itemlineret (
                                    ' TxnLineID,... ) VALUES ( @TxnLineID,... )".
                                    sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' Each item line is committed on its own as soon as it runs.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next

                            ' This event is skipped when a line throws, because the Catch is
                            ' reached first.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' A failure stops the remaining item lines of this receipt only.
                            ' Earlier inserts stay.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & itemReceip.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                            ' The pass then continues with the next receipt's item lines.
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                        End Try
                    Else
                        ' This delete is outside the per-receipt Try, so an exception from it
                        ' leaves the method and skips the group and items passes.
                        DeleteChildRecordFromDB("itemlineret", itemReceip.TxnID)
                    End If
                Next
            Finally
            End Try

            ' The group pass writes two tables: the group row goes to itemgrouplineret and its
            ' components go to itemlineret.
            Try
                For Each itemReceip As ItemReceipt In _itemReceiptList
                    ' Receipts without group lines only have their stored group rows deleted in
                    ' the Else branch.
                    If (itemReceip.itemGroupLineRetList.Count > 0) Then
                        Try
                            If gCancel = True Then
                                RaiseEvent CancelEvent()
                                Return
                            End If

                            ' Group rows are rewritten by the receipt's TxnID, following the same
                            ' empty-list rule as the other child tables.
                            DeleteChildRecordFromDB("itemgrouplineret", itemReceip.TxnID)

                            ' The table name is raised once per receipt that has group lines.
                            RaiseEvent ChildTableEvent("ItemGroupLine")
                            RaiseEvent StatusEvent("Sending to database: " & "ItemGroupLine")

                            ' The counter restarts for each receipt and counts group lines only.
                            Dim itemGroupLineRetRecCount As Long = 0
                            For Each itemGroupLineRet As ItemGroupLineRet In itemReceip.itemGroupLineRetList
                                itemGroupLineRetRecCount = itemGroupLineRetRecCount + 1
                                ' The numerator counts group lines only. Component lines inserted
                                ' below do not advance it.
                                RaiseEvent ChildRecordEvent(itemGroupLineRetRecCount, itemGroupLineRetCount)

                                ' The lists are cleared before each group INSERT. The component
                                ' loop clears them again before each component.
                                subSQL2 = ""
                                subSQL3 = ""

                                sql = "INSERT INTO itemgrouplineret ( "

                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()

                                    ' TxnLineID opens the column list without a comma, so each
                                    ' group line needs one.
                                    If (itemGroupLineRet.TxnLineID <> "") Then
                                        ' TxnLineID is also the key used below to delete this
                                        ' group's old component rows.
                                        .Parameters.AddWithValue("@TxnLineID", itemGroupLineRet.TxnLineID)
                                        subSQL2 = subSQL2 & "TxnLineID"
                                        subSQL3 = subSQL3 & "@TxnLineID"
                                    End If

                                    ' The item ID and name of the group line are each optional.
                                    If (itemGroupLineRet.ItemRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLineRet.ItemRef_ListID)
                                        subSQL2 = subSQL2 & ",ItemRef_ListID"
                                        subSQL3 = subSQL3 & ",@ItemRef_ListID"
                                    End If

                                    If (itemGroupLineRet.ItemRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLineRet.ItemRef_FullName)
                                        subSQL2 = subSQL2 & ",ItemRef_FullName"
                                        subSQL3 = subSQL3 & ",@ItemRef_FullName"
                                    End If

                                    ' The group reference ID is written only when present.
                                    If (itemGroupLineRet.ItemGroupRef_ListID <> "") Then
                                        .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLineRet.ItemGroupRef_ListID)
                                        subSQL2 = subSQL2 & ",ItemGroupRef_ListID"
                                        subSQL3 = subSQL3 & ",@ItemGroupRef_ListID"
                                    End If

                                    ' The group reference name is written independently of its ID.
                                    If (itemGroupLineRet.ItemGroupRef_FullName <> "") Then
                                        .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLineRet.ItemGroupRef_FullName)
                                        subSQL2 = subSQL2 & ",ItemGroupRef_FullName"
                                        subSQL3 = subSQL3 & ",@ItemGroupRef_FullName"
                                    End If

                                    ' Desc must stay bracketed because DESC is a reserved keyword
                                    ' in T-SQL.
                                    If (itemGroupLineRet.Desc <> "") Then
                                        .Parameters.AddWithValue("@FooDesc", itemGroupLineRet.Desc)
                                        subSQL2 = subSQL2 & ",[Desc]"
                                        subSQL3 = subSQL3 & ",@FooDesc"
                                    End If

                                    ' Quantity is parsed to Decimal with the current culture.
                                    If (itemGroupLineRet.Quantity <> "") Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLineRet.Quantity))
                                        subSQL2 = subSQL2 & ",Quantity"
                                        subSQL3 = subSQL3 & ",@Quantity"
                                    End If

                                    ' UnitOfMeasure is stored as text when present.
                                    If (itemGroupLineRet.UnitOfMeasure <> "") Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLineRet.UnitOfMeasure)
                                        subSQL2 = subSQL2 & ",UnitOfMeasure"
                                        subSQL3 = subSQL3 & ",@UnitOfMeasure"
                                    End If

                                    ' TotalAmount is parsed with the current culture, and
                                    ' unparseable text throws.
                                    If (itemGroupLineRet.TotalAmount <> "") Then
                                        .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLineRet.TotalAmount))
                                        subSQL2 = subSQL2 & ",TotalAmount"
                                        subSQL3 = subSQL3 & ",@TotalAmount"
                                    End If

                                    ' The fifteen custom fields are always listed, with NULL for
                                    ' empty values.
                                    If (itemGroupLineRet.CustomField1 <> "") Then
                                        .Parameters.AddWithValue("@CustomField1", itemGroupLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField1"
                                    subSQL3 = subSQL3 & ",@CustomField1"

                                    If (itemGroupLineRet.CustomField2 <> "") Then
                                        .Parameters.AddWithValue("@CustomField2", itemGroupLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField2"
                                    subSQL3 = subSQL3 & ",@CustomField2"

                                    If (itemGroupLineRet.CustomField3 <> "") Then
                                        .Parameters.AddWithValue("@CustomField3", itemGroupLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField3"
                                    subSQL3 = subSQL3 & ",@CustomField3"

                                    If (itemGroupLineRet.CustomField4 <> "") Then
                                        .Parameters.AddWithValue("@CustomField4", itemGroupLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField4"
                                    subSQL3 = subSQL3 & ",@CustomField4"

                                    If (itemGroupLineRet.CustomField5 <> "") Then
                                        .Parameters.AddWithValue("@CustomField5", itemGroupLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField5"
                                    subSQL3 = subSQL3 & ",@CustomField5"

                                    If (itemGroupLineRet.CustomField6 <> "") Then
                                        .Parameters.AddWithValue("@CustomField6", itemGroupLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField6"
                                    subSQL3 = subSQL3 & ",@CustomField6"

                                    If (itemGroupLineRet.CustomField7 <> "") Then
                                        .Parameters.AddWithValue("@CustomField7", itemGroupLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField7"
                                    subSQL3 = subSQL3 & ",@CustomField7"

                                    If (itemGroupLineRet.CustomField8 <> "") Then
                                        .Parameters.AddWithValue("@CustomField8", itemGroupLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField8"
                                    subSQL3 = subSQL3 & ",@CustomField8"

                                    If (itemGroupLineRet.CustomField9 <> "") Then
                                        .Parameters.AddWithValue("@CustomField9", itemGroupLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField9"
                                    subSQL3 = subSQL3 & ",@CustomField9"

                                    If (itemGroupLineRet.CustomField10 <> "") Then
                                        .Parameters.AddWithValue("@CustomField10", itemGroupLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField10"
                                    subSQL3 = subSQL3 & ",@CustomField10"

                                    If (itemGroupLineRet.CustomField11 <> "") Then
                                        .Parameters.AddWithValue("@CustomField11", itemGroupLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField11"
                                    subSQL3 = subSQL3 & ",@CustomField11"

                                    If (itemGroupLineRet.CustomField12 <> "") Then
                                        .Parameters.AddWithValue("@CustomField12", itemGroupLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField12"
                                    subSQL3 = subSQL3 & ",@CustomField12"

                                    If (itemGroupLineRet.CustomField13 <> "") Then
                                        .Parameters.AddWithValue("@CustomField13", itemGroupLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField13"
                                    subSQL3 = subSQL3 & ",@CustomField13"

                                    If (itemGroupLineRet.CustomField14 <> "") Then
                                        .Parameters.AddWithValue("@CustomField14", itemGroupLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField14"
                                    subSQL3 = subSQL3 & ",@CustomField14"

                                    If (itemGroupLineRet.CustomField15 <> "") Then
                                        .Parameters.AddWithValue("@CustomField15", itemGroupLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    subSQL2 = subSQL2 & ",CustomField15"
                                    subSQL3 = subSQL3 & ",@CustomField15"

                                    ' PARENT_IDKEY is written only when set.
                                    If (itemGroupLineRet.PARENT_IDKEY <> "") Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLineRet.PARENT_IDKEY)
                                        subSQL2 = subSQL2 & ",PARENT_IDKEY"
                                        subSQL3 = subSQL3 & ",@PARENT_IDKEY"
                                    End If

                                    ' A SeqNum of -1 means there is no sequence number. The value
                                    ' is passed as text.
                                    If (itemGroupLineRet.SeqNum <> -1) Then
                                        ' Only -1 is treated as absent, and any other SeqNum is
                                        ' stored.
                                        .Parameters.AddWithValue("@SeqNum", itemGroupLineRet.SeqNum.ToString)
                                        subSQL2 = subSQL2 & ",SeqNum"
                                        subSQL3 = subSQL3 & ",@SeqNum"
                                    End If

                                    ' The statement has the form "INSERT INTO itemgrouplineret (
                                    ' TxnLineID,... ) VALUES ( @TxnLineID,... )".
                                    sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' The group row is committed before any of its components are
                                ' written.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                                ' Component lines of a group go into itemlineret, the same table
                                ' as ordinary item lines. This delete is keyed by the group line's
                                ' TxnLineID rather than the receipt's TxnID. It runs once per
                                ' group line, after the group row is inserted and before that
                                ' group's components are inserted.
                                DeleteChildRecordFromDB("itemlineret", itemGroupLineRet.TxnLineID)

                                ' These inserts share the group pass's Try block. A failure on one
                                ' component skips the remaining components and the remaining group
                                ' lines of this receipt. Rows already inserted for the receipt
                                ' stay in place, because no transaction is used.
                                For Each itemLineRetX As ItemLineRet In itemGroupLineRet.itemLineRetList
                                    ' The lists are cleared for each component, so its INSERT does
                                    ' not include the group row's columns.
                                    subSQL2 = ""
                                    subSQL3 = ""

                                    ' Components use the same column set as ordinary item lines in
                                    ' the item-line pass.
                                    sql = "INSERT INTO itemlineret ( "

                                    ' A new command per component keeps its parameters apart from
                                    ' the group row's command.
                                    commandSQL = New SqlCommand()
                                    With commandSQL
                                        .Parameters.Clear()

                                        ' TxnLineID opens the component's column list without a
                                        ' comma, so each component needs one.
                                        If (itemLineRetX.TxnLineID <> "") Then
                                            ' A component with an empty TxnLineID makes the INSERT
                                            ' fail, which ends the group pass for this receipt.
                                            .Parameters.AddWithValue("@TxnLineID", itemLineRetX.TxnLineID)
                                            subSQL2 = subSQL2 & "TxnLineID"
                                            subSQL3 = subSQL3 & "@TxnLineID"
                                        End If

                                        ' The component's item ID is written only when present.
                                        If (itemLineRetX.ItemRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@ItemRef_ListID", itemLineRetX.ItemRef_ListID)
                                            subSQL2 = subSQL2 & ",ItemRef_ListID"
                                            subSQL3 = subSQL3 & ",@ItemRef_ListID"
                                        End If

                                        If (itemLineRetX.ItemRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@ItemRef_FullName", itemLineRetX.ItemRef_FullName)
                                            subSQL2 = subSQL2 & ",ItemRef_FullName"
                                            subSQL3 = subSQL3 & ",@ItemRef_FullName"
                                        End If

                                        ' The sales-rep reference on a component is optional.
                                        If (itemLineRetX.SalesRepRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRetX.SalesRepRef_ListID)
                                            subSQL2 = subSQL2 & ",SalesRepRef_ListID"
                                            subSQL3 = subSQL3 & ",@SalesRepRef_ListID"
                                        End If

                                        If (itemLineRetX.SalesRepRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRetX.SalesRepRef_FullName)
                                            subSQL2 = subSQL2 & ",SalesRepRef_FullName"
                                            subSQL3 = subSQL3 & ",@SalesRepRef_FullName"
                                        End If

                                        ' The inventory-site reference on a component follows the
                                        ' optional rule.
                                        If (itemLineRetX.InvSiteRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRetX.InvSiteRef_ListID)
                                            subSQL2 = subSQL2 & ",InvSiteRef_ListID"
                                            subSQL3 = subSQL3 & ",@InvSiteRef_ListID"
                                        End If

                                        If (itemLineRetX.InvSiteRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRetX.InvSiteRef_FullName)
                                            subSQL2 = subSQL2 & ",InvSiteRef_FullName"
                                            subSQL3 = subSQL3 & ",@InvSiteRef_FullName"
                                        End If

                                        If (itemLineRetX.InvSiteLocRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRetX.InvSiteLocRef_ListID)
                                            subSQL2 = subSQL2 & ",InvSiteLocRef_ListID"
                                            subSQL3 = subSQL3 & ",@InvSiteLocRef_ListID"
                                        End If

                                        If (itemLineRetX.InvSiteLocRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRetX.InvSiteLocRef_FullName)
                                            subSQL2 = subSQL2 & ",InvSiteLocRef_FullName"
                                            subSQL3 = subSQL3 & ",@InvSiteLocRef_FullName"
                                        End If

                                        ' SerialNumber and LotNumber on a component are stored as
                                        ' text when present.
                                        If (itemLineRetX.SerialNumber <> "") Then
                                            .Parameters.AddWithValue("@SerialNumber", itemLineRetX.SerialNumber)
                                            subSQL2 = subSQL2 & ",SerialNumber"
                                            subSQL3 = subSQL3 & ",@SerialNumber"
                                        End If

                                        If (itemLineRetX.LotNumber <> "") Then
                                            .Parameters.AddWithValue("@LotNumber", itemLineRetX.LotNumber)
                                            subSQL2 = subSQL2 & ",LotNumber"
                                            subSQL3 = subSQL3 & ",@LotNumber"
                                        End If

                                        ' Desc must stay bracketed because DESC is a reserved
                                        ' keyword in T-SQL.
                                        If (itemLineRetX.Desc <> "") Then
                                            .Parameters.AddWithValue("@FooDesc", itemLineRetX.Desc)
                                            subSQL2 = subSQL2 & ",[Desc]"
                                            subSQL3 = subSQL3 & ",@FooDesc"
                                        End If

                                        ' The component quantity is parsed to Decimal with the
                                        ' current culture.
                                        If (itemLineRetX.Quantity <> "") Then
                                            .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRetX.Quantity))
                                            subSQL2 = subSQL2 & ",Quantity"
                                            subSQL3 = subSQL3 & ",@Quantity"
                                        End If

                                        If (itemLineRetX.UnitOfMeasure <> "") Then
                                            .Parameters.AddWithValue("@UnitOfMeasure", itemLineRetX.UnitOfMeasure)
                                            subSQL2 = subSQL2 & ",UnitOfMeasure"
                                            subSQL3 = subSQL3 & ",@UnitOfMeasure"
                                        End If

                                        ' Cost and Amount on a component use the same Decimal
                                        ' parse.
                                        If (itemLineRetX.Cost <> "") Then
                                            .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRetX.Cost))
                                            subSQL2 = subSQL2 & ",Cost"
                                            subSQL3 = subSQL3 & ",@Cost"
                                        End If

                                        If (itemLineRetX.Amount <> "") Then
                                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRetX.Amount))
                                            subSQL2 = subSQL2 & ",Amount"
                                            subSQL3 = subSQL3 & ",@Amount"
                                        End If

                                        ' The customer and class references are included only when
                                        ' non-empty.
                                        If (itemLineRetX.CustomerRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRetX.CustomerRef_ListID)
                                            subSQL2 = subSQL2 & ",CustomerRef_ListID"
                                            subSQL3 = subSQL3 & ",@CustomerRef_ListID"
                                        End If

                                        If (itemLineRetX.CustomerRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRetX.CustomerRef_FullName)
                                            subSQL2 = subSQL2 & ",CustomerRef_FullName"
                                            subSQL3 = subSQL3 & ",@CustomerRef_FullName"
                                        End If

                                        If (itemLineRetX.ClassRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@ClassRef_ListID", itemLineRetX.ClassRef_ListID)
                                            subSQL2 = subSQL2 & ",ClassRef_ListID"
                                            subSQL3 = subSQL3 & ",@ClassRef_ListID"
                                        End If

                                        If (itemLineRetX.ClassRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@ClassRef_FullName", itemLineRetX.ClassRef_FullName)
                                            subSQL2 = subSQL2 & ",ClassRef_FullName"
                                            subSQL3 = subSQL3 & ",@ClassRef_FullName"
                                        End If

                                        ' The sales-tax code on a component is optional.
                                        If (itemLineRetX.SalesTaxCodeRef_ListID <> "") Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRetX.SalesTaxCodeRef_ListID)
                                            subSQL2 = subSQL2 & ",SalesTaxCodeRef_ListID"
                                            subSQL3 = subSQL3 & ",@SalesTaxCodeRef_ListID"
                                        End If

                                        If (itemLineRetX.SalesTaxCodeRef_FullName <> "") Then
                                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRetX.SalesTaxCodeRef_FullName)
                                            subSQL2 = subSQL2 & ",SalesTaxCodeRef_FullName"
                                            subSQL3 = subSQL3 & ",@SalesTaxCodeRef_FullName"
                                        End If

                                        ' BillableStatus is stored as text.
                                        If (itemLineRetX.BillableStatus <> "") Then
                                            .Parameters.AddWithValue("@BillableStatus", itemLineRetX.BillableStatus)
                                            subSQL2 = subSQL2 & ",BillableStatus"
                                            subSQL3 = subSQL3 & ",@BillableStatus"
                                        End If

                                        ' LinkedTxnID on a component is stored when present, as on
                                        ' ordinary item lines.
                                        If (itemLineRetX.LinkedTxnID <> "") Then
                                            .Parameters.AddWithValue("@LinkedTxnID", itemLineRetX.LinkedTxnID)
                                            subSQL2 = subSQL2 & ",LinkedTxnID"
                                            subSQL3 = subSQL3 & ",@LinkedTxnID"
                                        End If

                                        If (itemLineRetX.LinkedTxnLineID <> "") Then
                                            .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRetX.LinkedTxnLineID)
                                            subSQL2 = subSQL2 & ",LinkedTxnLineID"
                                            subSQL3 = subSQL3 & ",@LinkedTxnLineID"
                                        End If

                                        ' Custom fields on components are always listed, with NULL
                                        ' for empty values.
                                        If (itemLineRetX.CustomField1 <> "") Then
                                            .Parameters.AddWithValue("@CustomField1", itemLineRetX.CustomField1)
                                        Else
                                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField1"
                                        subSQL3 = subSQL3 & ",@CustomField1"

                                        If (itemLineRetX.CustomField2 <> "") Then
                                            .Parameters.AddWithValue("@CustomField2", itemLineRetX.CustomField2)
                                        Else
                                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField2"
                                        subSQL3 = subSQL3 & ",@CustomField2"

                                        If (itemLineRetX.CustomField3 <> "") Then
                                            .Parameters.AddWithValue("@CustomField3", itemLineRetX.CustomField3)
                                        Else
                                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField3"
                                        subSQL3 = subSQL3 & ",@CustomField3"

                                        If (itemLineRetX.CustomField4 <> "") Then
                                            .Parameters.AddWithValue("@CustomField4", itemLineRetX.CustomField4)
                                        Else
                                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField4"
                                        subSQL3 = subSQL3 & ",@CustomField4"

                                        If (itemLineRetX.CustomField5 <> "") Then
                                            .Parameters.AddWithValue("@CustomField5", itemLineRetX.CustomField5)
                                        Else
                                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField5"
                                        subSQL3 = subSQL3 & ",@CustomField5"

                                        If (itemLineRetX.CustomField6 <> "") Then
                                            .Parameters.AddWithValue("@CustomField6", itemLineRetX.CustomField6)
                                        Else
                                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField6"
                                        subSQL3 = subSQL3 & ",@CustomField6"

                                        If (itemLineRetX.CustomField7 <> "") Then
                                            .Parameters.AddWithValue("@CustomField7", itemLineRetX.CustomField7)
                                        Else
                                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField7"
                                        subSQL3 = subSQL3 & ",@CustomField7"

                                        If (itemLineRetX.CustomField8 <> "") Then
                                            .Parameters.AddWithValue("@CustomField8", itemLineRetX.CustomField8)
                                        Else
                                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField8"
                                        subSQL3 = subSQL3 & ",@CustomField8"

                                        If (itemLineRetX.CustomField9 <> "") Then
                                            .Parameters.AddWithValue("@CustomField9", itemLineRetX.CustomField9)
                                        Else
                                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField9"
                                        subSQL3 = subSQL3 & ",@CustomField9"

                                        If (itemLineRetX.CustomField10 <> "") Then
                                            .Parameters.AddWithValue("@CustomField10", itemLineRetX.CustomField10)
                                        Else
                                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField10"
                                        subSQL3 = subSQL3 & ",@CustomField10"

                                        If (itemLineRetX.CustomField11 <> "") Then
                                            .Parameters.AddWithValue("@CustomField11", itemLineRetX.CustomField11)
                                        Else
                                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField11"
                                        subSQL3 = subSQL3 & ",@CustomField11"

                                        If (itemLineRetX.CustomField12 <> "") Then
                                            .Parameters.AddWithValue("@CustomField12", itemLineRetX.CustomField12)
                                        Else
                                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField12"
                                        subSQL3 = subSQL3 & ",@CustomField12"

                                        If (itemLineRetX.CustomField13 <> "") Then
                                            .Parameters.AddWithValue("@CustomField13", itemLineRetX.CustomField13)
                                        Else
                                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField13"
                                        subSQL3 = subSQL3 & ",@CustomField13"

                                        If (itemLineRetX.CustomField14 <> "") Then
                                            .Parameters.AddWithValue("@CustomField14", itemLineRetX.CustomField14)
                                        Else
                                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField14"
                                        subSQL3 = subSQL3 & ",@CustomField14"

                                        If (itemLineRetX.CustomField15 <> "") Then
                                            .Parameters.AddWithValue("@CustomField15", itemLineRetX.CustomField15)
                                        Else
                                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                        End If
                                        subSQL2 = subSQL2 & ",CustomField15"
                                        subSQL3 = subSQL3 & ",@CustomField15"

                                        ' PARENT_IDKEY on a component is written only when set.
                                        If (itemLineRetX.PARENT_IDKEY <> "") Then
                                            .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRetX.PARENT_IDKEY)
                                            subSQL2 = subSQL2 & ",PARENT_IDKEY"
                                            subSQL3 = subSQL3 & ",@PARENT_IDKEY"
                                        End If

                                        ' GroupPARENT_IDKEY is written only when set, as in the
                                        ' item-line pass.
                                        If (itemLineRetX.GroupPARENT_IDKEY <> "") Then
                                            .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRetX.GroupPARENT_IDKEY)
                                            subSQL2 = subSQL2 & ",GroupPARENT_IDKEY"
                                            subSQL3 = subSQL3 & ",@GroupPARENT_IDKEY"
                                        End If

                                        ' A SeqNum of -1 means there is no sequence number. The
                                        ' value is passed as text.
                                        If (itemLineRetX.SeqNum <> -1) Then
                                            ' Only -1 is left out.
                                            .Parameters.AddWithValue("@SeqNum", itemLineRetX.SeqNum.ToString)
                                            subSQL2 = subSQL2 & ",SeqNum"
                                            subSQL3 = subSQL3 & ",@SeqNum"
                                        End If

                                        ' Each component becomes its own INSERT into itemlineret.
                                        sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                                        .Connection = oConnSQL
                                        .CommandType = CommandType.Text
                                        .CommandText = sql
                                    End With
                                    ' Each component is committed as soon as it runs.
                                    commandSQL.ExecuteNonQuery()
                                    commandSQL.Dispose()

                                Next
                            Next

                            ' The empty table name is raised only after every group and component
                            ' of this receipt was written.
                            RaiseEvent ChildTableEvent("")
                        Catch ex As Exception
                            ' sql may hold either a group INSERT or a component INSERT, whichever
                            ' was built last.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & itemReceip.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                            ' The pass then continues with the next receipt's groups.
                            NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                        End Try
                    Else
                        ' This delete is outside the per-receipt Try. An exception from it leaves
                        ' the method and skips the items pass.
                        DeleteChildRecordFromDB("itemgrouplineret", itemReceip.TxnID)
                    End If
                Next
            Finally
            End Try
        End If


        ' This pass is not gated by gSupportSubTablesPopulate. It visits every receipt in the
        ' list, including any whose header insert or update failed above.
        Try
            ' Each receipt gets one delete and one insert in the items table, whether or not its
            ' header or child rows were written.
            For Each itemReceip As ItemReceipt In _itemReceiptList
                ' The per-receipt Try means one failing items entry never stops the rest.
                Try
                    ' The status is raised before the cancel check, so a cancelled run still shows
                    ' this step once.
                    RaiseEvent StatusEvent("Sending to database: Item")
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return
                    End If

                    'add data to Item table
                    DeleteListRecordFromDB("items", itemReceip.TxnID, False)

                    ' The lists are cleared here because they still hold the last child INSERT's
                    ' text from the passes above.
                    subSQL2 = ""
                    subSQL3 = ""

                    ' The TxnID is inserted right after the DeleteListRecordFromDB call for the
                    ' same value.
                    sql = "INSERT INTO items ( "

                    ' A new command is made for each items entry, so no parameters from the child
                    ' passes remain.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' The receipt's TxnID is stored in the ListID column of the items table.
                        ' TableName always follows with a leading comma, so this entry must be
                        ' present for the statement to be valid.
                        If (itemReceip.TxnID <> "") Then
                            ' The receipt's TxnID is sent under the placeholder @ListID, and the
                            ' placeholder only has to match the one in subSQL3.
                            .Parameters.AddWithValue("@ListID", itemReceip.TxnID)
                            subSQL2 = subSQL2 & "ListID"
                            subSQL3 = subSQL3 & "@ListID"
                        End If

                        ' TableNameDB is written on every row, so each items entry records which
                        ' table the TxnID came from.
                        .Parameters.AddWithValue("@TableName", TableNameDB)
                        ' TableName is appended with its leading comma after ListID, whether or
                        ' not ListID was added.
                        subSQL2 = subSQL2 & ",TableName"
                        subSQL3 = subSQL3 & ",@TableName"

                        ' ExternalGUID is included only when present. Otherwise the items row gets
                        ' the column default.
                        If (itemReceip.ExternalGUID <> "") Then
                            .Parameters.AddWithValue("@ExternalGUID", itemReceip.ExternalGUID)
                            subSQL2 = subSQL2 & ",ExternalGUID"
                            subSQL3 = subSQL3 & ",@ExternalGUID"
                        End If

                        ' The statement takes the form "INSERT INTO items (
                        ' ListID,TableName[,ExternalGUID] ) VALUES (
                        ' @ListID,@TableName[,@ExternalGUID] )".
                        sql = sql & subSQL2 & " ) VALUES ( " & subSQL3 & " )"

                        ' The items insert uses the same open connection as every other statement
                        ' in this method.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' Once this statement succeeds, the items row replaces the one removed by the
                    ' delete above.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                Catch ex As Exception
                    ' A failure here only skips this receipt's items entry. The loop goes on with
                    ' the next receipt.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & itemReceip.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                    ' After this call the loop moves on, so the next receipt still gets its items
                    ' entry.
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                End Try
            Next
        Finally
        End Try


    End Sub
#End Region
#End Region
#End Region

End Class
