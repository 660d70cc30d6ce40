Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc

Partial Public Class Bills
    ''' <summary>
    ''' Writes every bill in _billList to the Access table bill. A bill whose TxnID is found is
    ''' updated; otherwise it is inserted. When gSupportSubTablesPopulate is set, four further
    ''' passes over the same list rewrite each bill's rows in linkedtxnret, expenselineret,
    ''' itemlineret and itemgrouplineret. Every record runs in its own Try, so a failing row is
    ''' logged through glog and NewError and the loop moves to the next record. An empty list raises
    ''' no events and touches no table. No transaction is opened here, so rows written before a
    ''' cancel or an error stay in the database.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _billList As List(Of Bill))
        ' sSql holds only the COUNT lookup text. It is rebuilt with the same text for every bill
        ' that runs the lookup, so only the bound TxnID differs from one bill to the next.
        Dim sSql As String = ""
        ' sqlStmt is shared by the bill pass and all four child passes. Each UPDATE or INSERT
        ' overwrites it from its first line, and each Catch reads it to log the statement that was
        ' being built or run. It therefore has to keep that text until the matching Catch has
        ' logged it.
        Dim sqlStmt As String = ""
        ' sqlWhat collects the column list of whichever INSERT is being built, and sqlValue
        ' collects the matching placeholders in the same order. Both are cleared before every
        ' INSERT. The UPDATE path builds its text directly in sqlStmt and never uses them.
        Dim sqlWhat As String = ""
        Dim sqlValue As String = ""

        ' tempCnt is an Object so it can take the boxed value from ExecuteScalar. It is declared
        ' once for the whole call and is not reset between bills. It only changes when the lookup
        ' below runs.
        Dim tempCnt As Object = 0

        ' Totals of child lines across the bills whose row was written in the first pass. They are
        ' passed as the second argument of ChildRecordEvent.
        Dim LinkedTxnCnt As Long = 0
        ' ExpenseLineRetCnt, ItemLineRetCnt and ItemGroupLineRetCnt follow the same rule as
        ' LinkedTxnCnt. ItemLineRetCnt counts only the item lines a bill holds directly.
        ' ItemGroupLineRetCnt counts group lines only, so item lines nested inside a group are in
        ' neither total.
        Dim ExpenseLineRetCnt As Long = 0
        Dim ItemLineRetCnt As Long = 0
        Dim ItemGroupLineRetCnt As Long = 0

        '1st  ------------------------------------------------------------------------------
        For Each _bill In _billList

            ' The Try covers the existence lookup, every conversion, the statement build and the
            ' write. A failed count query, an unreadable date or a database error therefore all
            ' land in the same Catch, and only this bill's row is skipped.
            Try

                ' Raised once per bill, before the cancel check.
                RaiseEvent StatusEvent("Sending to database: Bill")

                ' Checked once before each bill's row. A cancel here leaves the bills already
                ' written in place and skips every child pass.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so listeners learn that the run
                    ' stopped. Exit Sub skips the rest of the method, so no RecordEvent is raised
                    ' for this bill and none of the child passes run, even for bills whose rows
                    ' were already written.
                    RaiseEvent CancelEvent()
                    ' Exit Sub from inside the Try does not enter the Catch, so a cancel is never
                    ' logged through glog or NewError.
                    Exit Sub
                End If

                ' The existence lookup runs only when at least one of these three flags holds.
                ' VB's Or evaluates all three operands. When the lookup is skipped, tempCnt keeps
                ' what it already held. That is 0 before any lookup has run, or otherwise the
                ' count from the most recent bill that ran it, and that value alone picks UPDATE
                ' or INSERT below. If none of the flags holds for any bill, tempCnt stays 0 and
                ' every bill takes the INSERT branch.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Only one placeholder appears in this text, so the positional binding of OLE
                    ' DB raises no ordering question for this statement.
                    sSql = "SELECT COUNT(*) FROM bill WHERE TxnID = @TxnID"
                    ' Each statement gets a new OleDbCommand assigned to the shared commandAccess
                    ' field, always on oConnAccess.
                    commandAccess = New OleDbCommand(sSql, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string, so the parameter always has a
                    ' value to bind.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_bill.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row. A COUNT(*) query
                    ' always yields one row, so tempCnt receives the number of stored bill rows
                    ' with this TxnID, or 0 when there are none. If the query throws, the Catch
                    ' skips this bill before tempCnt is read.
                    tempCnt = commandAccess.ExecuteScalar()
                End If

                ' tempCnt is an Object, so this comparison is late bound on the boxed COUNT
                ' result. Any count above zero takes the UPDATE path, including 2 when a TxnID is
                ' already stored twice. The UPDATE then changes every row carrying that TxnID. If
                ' the list holds two bills with the same TxnID and the lookup runs for both, the
                ' first is inserted and the second updates that row.
                If tempCnt > 0 Then

                    ' OLE DB binds parameters by position, not by name. The AddWithValue calls
                    ' must therefore be made in the same order as their placeholders appear in
                    ' sqlStmt. Each block below adds its parameter and appends its SET item
                    ' together, and they should stay paired when a column is added, removed or
                    ' moved. @TxnID is added last because its placeholder sits in the WHERE clause
                    ' at the very end of the text.
                    sqlStmt = "UPDATE bill Set "
                    ' A fresh command is created for each bill, so no parameter from the previous
                    ' bill's statement can reach this one. The connection, command type and text
                    ' are set only after every parameter has been added.
                    commandAccess = New OleDbCommand()

                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated opens the SET list without a comma. Every later item is
                        ' appended with a leading comma.
                        If _bill.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, which the Catch below logs, and the
                            ' bill row is then neither updated nor inserted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_bill.TimeCreated))
                            ' With TimeCreated present, the text reads "UPDATE bill Set
                            ' TimeCreated =@TimeCreated", and each later item adds
                            ' ",Column=@Param". When TimeCreated is empty, the first item that
                            ' follows begins with a comma, and the Replace after the last column
                            ' removes it.
                            sqlStmt = sqlStmt & "TimeCreated =@TimeCreated"
                        End If

                        ' For String properties, VB's <> treats Nothing as equal to "". A value
                        ' that was never set is therefore skipped exactly like an empty one, and
                        ' the test itself cannot throw on Nothing. The same holds for every <> ""
                        ' check in this method.
                        If _bill.TimeModified <> "" Then
                            ' TimeModified goes through the same culture-dependent
                            ' Convert.ToDateTime as TimeCreated. A value that fails to parse
                            ' aborts this bill's whole statement, not just this column.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_bill.TimeModified))
                            sqlStmt = sqlStmt & ",TimeModified=@TimeModified"
                        End If

                        If _bill.EditSequence <> "" Then
                            ' EditSequence is bound as the raw string. Because it is set only when
                            ' non-empty, an empty value keeps the stored EditSequence instead of
                            ' clearing it.
                            .Parameters.AddWithValue("@EditSequence", _bill.EditSequence)
                            sqlStmt = sqlStmt & ",EditSequence=@EditSequence"
                        End If

                        If _bill.TxnNumber <> "" Then
                            ' Integer.Parse accepts an optional sign and digits, with surrounding
                            ' white space. "1,234" throws FormatException, and anything above
                            ' 2147483647 throws OverflowException. Either one sends this bill to
                            ' the Catch, and no row is written for it.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_bill.TxnNumber))
                            sqlStmt = sqlStmt & ",TxnNumber=@TxnNumber"
                        End If

                        ' From here on, the vendor, address, account, currency, terms, RefNumber
                        ' and Memo columns are always in the SET list. An empty source value binds
                        ' DBNull, so a value that is empty in the bill object is cleared in the
                        ' stored row. The other columns are set only when non-empty: the times,
                        ' EditSequence, TxnNumber, the dates, the amounts, ExchangeRate, the Clear
                        ' and Is flags, the sales tax code pair, ExternalGUID and UserData. For
                        ' those, an empty value leaves whatever the row already holds.
                        If _bill.VendorRef_ListID <> "" Then
                            ' The value is passed as a String. AddWithValue infers the parameter
                            ' type from the .NET type, so a text parameter is sent.
                            .Parameters.AddWithValue("@VendorRef_ListID", _bill.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value. Binding it writes Null into the
                            ' column, which is how an empty vendor ListID clears one stored
                            ' earlier.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' The SET item is appended after the If/Else, not inside one branch. That
                        ' keeps one placeholder for each parameter whichever branch ran. Moving it
                        ' into the If would leave a DBNull parameter without a placeholder and
                        ' shift every later binding by one position.
                        sqlStmt = sqlStmt & ",VendorRef_ListID=@VendorRef_ListID"

                        If _bill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", _bill.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        ' The FullName is cleared independently of the ListID. A bill with a
                        ' ListID but an empty FullName stores the new ListID and Null for the
                        ' name.
                        sqlStmt = sqlStmt & ",VendorRef_FullName=@VendorRef_FullName"

                        ' The address parts follow the same DBNull rule, so the stored address is
                        ' rewritten as a whole on every update. For example, if a row holds text
                        ' in Addr3 and the incoming Addr3 is empty, Addr3 is Null after the
                        ' update.
                        If _bill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", _bill.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_Addr1=@VendorAddress_Addr1"

                        If _bill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", _bill.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_Addr2=@VendorAddress_Addr2"

                        If _bill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", _bill.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_Addr3=@VendorAddress_Addr3"

                        If _bill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", _bill.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_Addr4=@VendorAddress_Addr4"

                        If _bill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", _bill.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_Addr5=@VendorAddress_Addr5"

                        If _bill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", _bill.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_City=@VendorAddress_City"

                        If _bill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", _bill.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_State=@VendorAddress_State"

                        If _bill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", _bill.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        ' PostalCode is bound as text exactly as the bill carries it. Nothing here
                        ' converts it to a number or trims it.
                        sqlStmt = sqlStmt & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"

                        If _bill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", _bill.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",VendorAddress_Country=@VendorAddress_Country"

                        If _bill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", _bill.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        ' VendorAddress_Note is the last address item. Like the others, it is
                        ' cleared when the incoming value is empty.
                        sqlStmt = sqlStmt & ",VendorAddress_Note=@VendorAddress_Note"

                        If _bill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _bill.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        ' The accounts payable reference pair is always in the SET list. An empty
                        ' ListID or FullName writes Null, as the vendor pair does.
                        sqlStmt = sqlStmt & ",APAccountRef_ListID=@APAccountRef_ListID"

                        If _bill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _bill.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",APAccountRef_FullName=@APAccountRef_FullName"

                        If _bill.TxnDate <> "" Then
                            ' TxnDate is set only when non-empty, so an empty TxnDate never clears
                            ' a stored date. Parsing uses the current culture, so the same digits
                            ' can name different days on machines with different regional
                            ' settings.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_bill.TxnDate))
                            sqlStmt = sqlStmt & ",TxnDate=@TxnDate"
                        End If

                        If _bill.DueDate <> "" Then
                            ' DueDate follows the TxnDate rule. It is kept when empty and replaced
                            ' when present, and a parse failure skips the bill.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_bill.DueDate))
                            sqlStmt = sqlStmt & ",DueDate=@DueDate"
                        End If

                        If _bill.AmountDue <> "" Then
                            ' Convert.ToDecimal reads the text with the current culture. Under a
                            ' culture whose decimal mark is a comma, "12.50" is read as 1250,
                            ' because the dot is taken as a group separator. Text it cannot read
                            ' throws, and the bill goes to the Catch.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(_bill.AmountDue))
                            sqlStmt = sqlStmt & ",AmountDue=@AmountDue"
                        End If

                        If _bill.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _bill.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        ' The currency pair is always written, so an empty CurrencyRef_ListID
                        ' clears it. ExchangeRate, which follows, keeps its stored value when it
                        ' arrives empty, so the two can end up describing different currencies.
                        sqlStmt = sqlStmt & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If _bill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _bill.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If _bill.ExchangeRate <> "" Then
                            ' ExchangeRate is converted with Convert.ToDecimal under the current
                            ' culture, the same as AmountDue, and is bound as a Decimal.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_bill.ExchangeRate))
                            sqlStmt = sqlStmt & ",ExchangeRate=@ExchangeRate"
                        End If

                        If _bill.ClearExpenseLines <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding white space. "1", "0" or "Y" throw
                            ' FormatException, and the whole bill row is then skipped.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(_bill.ClearExpenseLines))
                            sqlStmt = sqlStmt & ",ClearExpenseLines=@ClearExpenseLines"
                        End If

                        If _bill.ClearItemLines <> "" Then
                            ' ClearItemLines uses the same True/False parsing as
                            ' ClearExpenseLines. Any other text ends this bill's update in the
                            ' Catch.
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(_bill.ClearItemLines))
                            sqlStmt = sqlStmt & ",ClearItemLines=@ClearItemLines"
                        End If

                        If _bill.AmountDueInHomeCurrency <> "" Then
                            ' AmountDueInHomeCurrency is optional like AmountDue. When it is empty
                            ' the stored value is kept, and text that cannot be read skips the
                            ' bill.
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(_bill.AmountDueInHomeCurrency))
                            sqlStmt = sqlStmt & ",AmountDueInHomeCurrency=@AmountDueInHomeCurrency"
                        End If

                        If _bill.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _bill.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",RefNumber=@RefNumber"

                        If _bill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _bill.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",TermsRef_ListID=@TermsRef_ListID"

                        If _bill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _bill.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sqlStmt = sqlStmt & ",TermsRef_FullName=@TermsRef_FullName"

                        If _bill.Memo <> "" Then
                            ' Parameter names are only labels in this OLE DB text. @FooMemo is
                            ' used here and again in the INSERT and the expense line statements,
                            ' each time in its own command, so the repeated name never collides.
                            .Parameters.AddWithValue("@FooMemo", _bill.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is bracketed because MEMO is a reserved word in Access SQL. The
                        ' parameter name does not have to match the column, since binding follows
                        ' position.
                        sqlStmt = sqlStmt & ",[Memo]=@FooMemo"

                        If _bill.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded, IsPaid and the two Clear flags are bound as Boolean
                            ' values after parsing. The column therefore receives the parsed flag,
                            ' not the text.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_bill.IsTaxIncluded))
                            sqlStmt = sqlStmt & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If _bill.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _bill.SalesTaxCodeRef_ListID)
                            ' Unlike the other reference pairs, the sales tax code is written only
                            ' when present. An empty value keeps what the stored row already
                            ' holds.
                            sqlStmt = sqlStmt & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If _bill.SalesTaxCodeRef_FullName <> "" Then
                            ' The FullName is checked separately from the ListID, so either half
                            ' of the sales tax pair can be updated on its own.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _bill.SalesTaxCodeRef_FullName)
                            sqlStmt = sqlStmt & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If _bill.IsPaid <> "" Then
                            ' IsPaid is set only when present. An empty value leaves the stored
                            ' flag unchanged rather than writing False.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(_bill.IsPaid))
                            sqlStmt = sqlStmt & ",IsPaid=@IsPaid"
                        End If

                        If _bill.OpenAmount <> "" Then
                            ' OpenAmount is the last amount in the SET list. Like the other
                            ' amounts, it is parsed under the current culture and kept when empty.
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(_bill.OpenAmount))
                            sqlStmt = sqlStmt & ",OpenAmount=@OpenAmount"
                        End If

                        If _bill.ExternalGUID <> "" Then
                            ' ExternalGUID is passed as the raw string and is not parsed into a
                            ' Guid. Text that is not in GUID form is therefore not rejected by
                            ' this code.
                            .Parameters.AddWithValue("@ExternalGUID", _bill.ExternalGUID)
                            sqlStmt = sqlStmt & ",ExternalGUID=@ExternalGUID"
                        End If

                        If _bill.UserData <> "" Then
                            ' UserData is the last SET item. It sits just before the WHERE clause
                            ' in the text, so its parameter is bound just before @TxnID.
                            .Parameters.AddWithValue("@UserData", _bill.UserData)
                            sqlStmt = sqlStmt & ",UserData=@UserData"
                        End If

                        ' Because the vendor columns are always appended, the SET list is never
                        ' empty and this Replace always has an item to follow. For example, with
                        ' TimeCreated empty and TimeModified set, the text starts "UPDATE bill Set
                        ' ,TimeModified=@TimeModified" and becomes "UPDATE bill Set
                        ' TimeModified=@TimeModified". The matched prefix must stay identical to
                        ' the opening text assigned to sqlStmt above.
                        sqlStmt = sqlStmt.Replace("UPDATE bill Set ,", "UPDATE bill Set ")

                        If _bill.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _bill.TxnID)
                            ' The row is matched on the same TxnID value the count query looked
                            ' up.
                            sqlStmt = sqlStmt & " WHERE TxnID=@TxnID"
                        End If

                        ' Connection and text are attached after the parameters. Nothing reaches
                        ' the database until ExecuteNonQuery.
                        .Connection = oConnAccess
                        ' With CommandType.Text, the provider runs sqlStmt as written and fills
                        ' its placeholders from the Parameters collection in order.
                        .CommandType = CommandType.Text
                        ' sqlStmt keeps the same text after this assignment. If ExecuteNonQuery
                        ' throws, the Catch logs the exact statement that failed, placeholders
                        ' included.
                        .CommandText = sqlStmt
                    End With

                    ' An exception here goes to the Catch, and the bill is then not counted in
                    ' gRowsUpdated.
                    commandAccess.ExecuteNonQuery()
                    ' gRowsUpdated and gRowsAdded are not reset in this method, so they carry over
                    ' whatever they held before the call.
                    gRowsUpdated += 1

                Else

                    ' Both lists are cleared for each bill. Without this, a list would start with
                    ' the previous bill's columns, and their count would no longer match the
                    ' parameters added to the new command.
                    sqlWhat = ""
                    sqlValue = ""
                    ' The INSERT names only the columns whose values are non-empty. Omitted
                    ' columns take the table's default or Null. sqlWhat and sqlValue grow side by
                    ' side and are joined at the end, and the parameters must be added in that
                    ' same order.
                    sqlStmt = "INSERT INTO bill ( "
                    ' Like the UPDATE, the INSERT gets a new command object. Its Parameters
                    ' collection starts empty, so only the columns added below are bound.
                    commandAccess = New OleDbCommand()

                    With commandAccess
                        .Parameters.Clear()


                        ' TxnID opens both the column list and the value list without a leading
                        ' comma. Every later column appends with one.
                        If _bill.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _bill.TxnID)
                            ' When present, TxnID is the only entry without a leading comma. It
                            ' opens both lists and is bound first, while the UPDATE binds it last,
                            ' so each statement keeps its own order.
                            sqlWhat = sqlWhat & "TxnID"
                            sqlValue = sqlValue & "@TxnID"
                        End If

                        If _bill.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are parsed with Convert.ToDateTime
                            ' under the current culture, as in the UPDATE. Text that cannot be
                            ' read sends the bill to the Catch, and no row is inserted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_bill.TimeCreated))
                            sqlWhat = sqlWhat & ",TimeCreated"
                            sqlValue = sqlValue & ",@TimeCreated"
                        End If

                        If _bill.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_bill.TimeModified))
                            sqlWhat = sqlWhat & ",TimeModified"
                            sqlValue = sqlValue & ",@TimeModified"
                        End If

                        If _bill.EditSequence <> "" Then
                            ' EditSequence is inserted as given, without conversion.
                            .Parameters.AddWithValue("@EditSequence", _bill.EditSequence)
                            sqlWhat = sqlWhat & ",EditSequence"
                            sqlValue = sqlValue & ",@EditSequence"
                        End If

                        If _bill.TxnNumber <> "" Then
                            ' TxnNumber goes through Integer.Parse here as well. The sign,
                            ' separator and range limits described for the UPDATE apply unchanged.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_bill.TxnNumber))
                            sqlWhat = sqlWhat & ",TxnNumber"
                            sqlValue = sqlValue & ",@TxnNumber"
                        End If

                        ' In the INSERT, an empty vendor, account, currency, terms, RefNumber or
                        ' Memo value is left out of the statement rather than bound as DBNull. A
                        ' new row then takes the column default, which can differ from the Null
                        ' that the UPDATE writes for the same empty value.
                        If _bill.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", _bill.VendorRef_ListID)
                            sqlWhat = sqlWhat & ",VendorRef_ListID"
                            sqlValue = sqlValue & ",@VendorRef_ListID"
                        End If

                        If _bill.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", _bill.VendorRef_FullName)
                            sqlWhat = sqlWhat & ",VendorRef_FullName"
                            sqlValue = sqlValue & ",@VendorRef_FullName"
                        End If

                        ' The AP account pair is inserted only where each half has a value. The
                        ' two halves are checked separately.
                        If _bill.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", _bill.APAccountRef_ListID)
                            sqlWhat = sqlWhat & ",APAccountRef_ListID"
                            sqlValue = sqlValue & ",@APAccountRef_ListID"
                        End If

                        If _bill.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", _bill.APAccountRef_FullName)
                            sqlWhat = sqlWhat & ",APAccountRef_FullName"
                            sqlValue = sqlValue & ",@APAccountRef_FullName"
                        End If

                        If _bill.TxnDate <> "" Then
                            ' Dates are bound as DateTime values, not text, so the column receives
                            ' the parsed value.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_bill.TxnDate))
                            sqlWhat = sqlWhat & ",TxnDate"
                            sqlValue = sqlValue & ",@TxnDate"
                        End If

                        If _bill.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_bill.DueDate))
                            sqlWhat = sqlWhat & ",DueDate"
                            sqlValue = sqlValue & ",@DueDate"
                        End If

                        If _bill.AmountDue <> "" Then
                            ' AmountDue and the other amounts below are bound as Decimal after
                            ' culture-dependent parsing.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(_bill.AmountDue))
                            sqlWhat = sqlWhat & ",AmountDue"
                            sqlValue = sqlValue & ",@AmountDue"
                        End If

                        If _bill.CurrencyRef_ListID <> "" Then
                            ' The currency pair is optional in the INSERT. An empty ListID leaves
                            ' the column out, independently of the FullName.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _bill.CurrencyRef_ListID)
                            sqlWhat = sqlWhat & ",CurrencyRef_ListID"
                            sqlValue = sqlValue & ",@CurrencyRef_ListID"
                        End If

                        If _bill.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _bill.CurrencyRef_FullName)
                            sqlWhat = sqlWhat & ",CurrencyRef_FullName"
                            sqlValue = sqlValue & ",@CurrencyRef_FullName"
                        End If

                        If _bill.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_bill.ExchangeRate))
                            sqlWhat = sqlWhat & ",ExchangeRate"
                            sqlValue = sqlValue & ",@ExchangeRate"
                        End If

                        If _bill.ClearExpenseLines <> "" Then
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(_bill.ClearExpenseLines))
                            sqlWhat = sqlWhat & ",ClearExpenseLines"
                            sqlValue = sqlValue & ",@ClearExpenseLines"
                        End If

                        If _bill.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(_bill.ClearItemLines))
                            sqlWhat = sqlWhat & ",ClearItemLines"
                            sqlValue = sqlValue & ",@ClearItemLines"
                        End If

                        If _bill.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(_bill.AmountDueInHomeCurrency))
                            sqlWhat = sqlWhat & ",AmountDueInHomeCurrency"
                            sqlValue = sqlValue & ",@AmountDueInHomeCurrency"
                        End If

                        If _bill.RefNumber <> "" Then
                            ' RefNumber is inserted as text when present and is left out
                            ' otherwise.
                            .Parameters.AddWithValue("@RefNumber", _bill.RefNumber)
                            sqlWhat = sqlWhat & ",RefNumber"
                            sqlValue = sqlValue & ",@RefNumber"
                        End If

                        If _bill.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _bill.TermsRef_ListID)
                            sqlWhat = sqlWhat & ",TermsRef_ListID"
                            sqlValue = sqlValue & ",@TermsRef_ListID"
                        End If

                        If _bill.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _bill.TermsRef_FullName)
                            sqlWhat = sqlWhat & ",TermsRef_FullName"
                            sqlValue = sqlValue & ",@TermsRef_FullName"
                        End If

                        If _bill.Memo <> "" Then
                            ' The column name is bracketed and the placeholder is @FooMemo,
                            ' matching the UPDATE. Only the order of placeholder and parameter has
                            ' to agree.
                            .Parameters.AddWithValue("@FooMemo", _bill.Memo)
                            sqlWhat = sqlWhat & ",[Memo]"
                            sqlValue = sqlValue & ",@FooMemo"
                        End If

                        If _bill.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_bill.IsTaxIncluded))
                            sqlWhat = sqlWhat & ",IsTaxIncluded"
                            sqlValue = sqlValue & ",@IsTaxIncluded"
                        End If

                        If _bill.SalesTaxCodeRef_ListID <> "" Then
                            ' The sales tax code pair is handled the same way in both statements:
                            ' each half is written only when it has a value.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _bill.SalesTaxCodeRef_ListID)
                            sqlWhat = sqlWhat & ",SalesTaxCodeRef_ListID"
                            sqlValue = sqlValue & ",@SalesTaxCodeRef_ListID"
                        End If

                        If _bill.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _bill.SalesTaxCodeRef_FullName)
                            sqlWhat = sqlWhat & ",SalesTaxCodeRef_FullName"
                            sqlValue = sqlValue & ",@SalesTaxCodeRef_FullName"
                        End If

                        If _bill.IsPaid <> "" Then
                            ' IsPaid is the last flag in the list. The address block that follows
                            ' keeps appending to the same two lists, so it cannot be moved without
                            ' moving its parameters with it.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(_bill.IsPaid))
                            sqlWhat = sqlWhat & ",IsPaid"
                            sqlValue = sqlValue & ",@IsPaid"
                        End If

                        ' Here the address columns come after IsPaid, while in the UPDATE they
                        ' follow the vendor reference. Column order in an INSERT list need not
                        ' follow the table. Only the column list, the value list and the parameter
                        ' order must agree with each other.
                        If _bill.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", _bill.VendorAddress_Addr1)
                            sqlWhat = sqlWhat & ",VendorAddress_Addr1"
                            sqlValue = sqlValue & ",@VendorAddress_Addr1"
                        End If

                        If _bill.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", _bill.VendorAddress_Addr2)
                            sqlWhat = sqlWhat & ",VendorAddress_Addr2"
                            sqlValue = sqlValue & ",@VendorAddress_Addr2"
                        End If

                        If _bill.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", _bill.VendorAddress_Addr3)
                            sqlWhat = sqlWhat & ",VendorAddress_Addr3"
                            sqlValue = sqlValue & ",@VendorAddress_Addr3"
                        End If

                        If _bill.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", _bill.VendorAddress_Addr4)
                            sqlWhat = sqlWhat & ",VendorAddress_Addr4"
                            sqlValue = sqlValue & ",@VendorAddress_Addr4"
                        End If

                        If _bill.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", _bill.VendorAddress_Addr5)
                            sqlWhat = sqlWhat & ",VendorAddress_Addr5"
                            sqlValue = sqlValue & ",@VendorAddress_Addr5"
                        End If

                        If _bill.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", _bill.VendorAddress_City)
                            sqlWhat = sqlWhat & ",VendorAddress_City"
                            sqlValue = sqlValue & ",@VendorAddress_City"
                        End If

                        If _bill.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", _bill.VendorAddress_State)
                            sqlWhat = sqlWhat & ",VendorAddress_State"
                            sqlValue = sqlValue & ",@VendorAddress_State"
                        End If

                        If _bill.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", _bill.VendorAddress_PostalCode)
                            sqlWhat = sqlWhat & ",VendorAddress_PostalCode"
                            ' PostalCode, like every address part in the INSERT, is included only
                            ' when non-empty, with no DBNull branch.
                            sqlValue = sqlValue & ",@VendorAddress_PostalCode"
                        End If

                        If _bill.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", _bill.VendorAddress_Country)
                            sqlWhat = sqlWhat & ",VendorAddress_Country"
                            sqlValue = sqlValue & ",@VendorAddress_Country"
                        End If

                        If _bill.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", _bill.VendorAddress_Note)
                            sqlWhat = sqlWhat & ",VendorAddress_Note"
                            sqlValue = sqlValue & ",@VendorAddress_Note"
                        End If

                        If _bill.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(_bill.OpenAmount))
                            sqlWhat = sqlWhat & ",OpenAmount"
                            sqlValue = sqlValue & ",@OpenAmount"
                        End If

                        If _bill.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as raw text, as in the UPDATE.
                            .Parameters.AddWithValue("@ExternalGUID", _bill.ExternalGUID)
                            sqlWhat = sqlWhat & ",ExternalGUID"
                            sqlValue = sqlValue & ",@ExternalGUID"
                        End If

                        If _bill.UserData <> "" Then
                            ' UserData is the last column, so its placeholder closes the value
                            ' list before the text is joined.
                            .Parameters.AddWithValue("@UserData", _bill.UserData)
                            sqlWhat = sqlWhat & ",UserData"
                            sqlValue = sqlValue & ",@UserData"
                        End If

                        ' Example with TxnID, TxnDate and AmountDue present and everything else
                        ' empty: "INSERT INTO bill ( TxnID,TxnDate,AmountDue ) VALUES (
                        ' @TxnID,@TxnDate,@AmountDue )", with three parameters bound in that
                        ' order.
                        sqlStmt = sqlStmt & sqlWhat & " ) VALUES ( " & sqlValue & " )"

                        ' The connection is attached only after the text is assembled. Every
                        ' statement in this method runs on oConnAccess. The method never opens or
                        ' closes it, so the connection must already be open for ExecuteNonQuery to
                        ' succeed.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlStmt
                    End With

                    ' If the INSERT throws, for instance because a column rejects a value, the
                    ' Catch logs it and gRowsAdded is not incremented. The affected-row count
                    ' returned by ExecuteNonQuery is not used.
                    commandAccess.ExecuteNonQuery()
                    ' gRowsAdded counts INSERT statements that ran without an exception. It is a
                    ' count of attempts that succeeded, not a recount of the table.
                    gRowsAdded += 1

                End If

                ' Reports rows written so far against gtotalRecord. A bill that failed adds
                ' nothing, so the first argument can finish below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)


                ' These totals grow only for bills whose own row was written, because a failure
                ' above jumps straight to the Catch. The child passes below still visit every bill
                ' in the list, including bills whose row failed here, and write their lines.
                LinkedTxnCnt += _bill.linkedTxnList.Count
                ' The four lists are read with .Count, so each is expected to be a non-Nothing
                ' list. A Nothing list here would throw after the bill's row was already written
                ' and counted, and that bill's remaining totals would then be skipped.
                ExpenseLineRetCnt += _bill.expenseLineRetList.Count
                ItemLineRetCnt += _bill.itemLineRetList.Count
                ItemGroupLineRetCnt += _bill.itemGroupLineRetList.Count

            Catch ex As Exception

                ' sqlStmt holds the text built so far for this bill, not the bound values. If the
                ' count query itself throws, sqlStmt still holds the previous bill's statement, or
                ' "" on the first bill. A Nothing TxnID concatenates as an empty string.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _bill.TxnID & ". " & sqlStmt & " " & ex.Message, gMyName, False)
                ' The error is filed under TableNameQB. The child passes file theirs under literal
                ' names instead.
                NewError(TableNameQB, "Populating Access", ex.Message, _bill.TxnID)
            End Try

        Next

        '2nd LinkedTxn -----------------------------------------------------------
        If gSupportSubTablesPopulate Then

            ' Each child table gets its own full pass over the list, so all linked transactions
            ' are written before any expense line. Cancellation is checked only for bills that
            ' have lines in the current pass.
            For Each _bill In _billList

                ' A bill with an empty list skips the whole block, including the delete. Any rows
                ' already stored for it in linkedtxnret are therefore left as they are.
                If _bill.linkedTxnList.Count > 0 Then

                    ' Only bills with at least one linked transaction raise this status, and it is
                    ' raised before the cancel check.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' gCancel is read again for each bill that has linked transactions. A cancel
                    ' set while the first pass was running stops this pass at its first such bill.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Existing rows for this bill are removed before inserting, so a second run
                    ' replaces the lines instead of adding a copy. The delete is outside any Try
                    ' in this method, so an exception it lets escape ends AccessPopulate. If every
                    ' insert below fails, the bill is left with no rows in this table.
                    Call DeleteChildRecordFromDB("linkedtxnret", _bill.TxnID)

                    ' ChildTableEvent names the table being written. The call with "" after the
                    ' loop marks the end of that table.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' The status is raised again after the delete and the table event, once per
                    ' bill with linked transactions.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' Counts lines within this bill only and restarts at 0 for each bill, while
                    ' the total passed alongside it was summed over bills in the first pass.
                    Dim linkedtxnrecs As Long = 0

                    ' Lines are written in list order. SeqNum, when set, is stored alongside but
                    ' does not change the order used here.
                    For Each _linkedTxn In _bill.linkedTxnList

                        ' Each linked transaction has its own Try, so one bad row is logged and
                        ' the next is still attempted. The delete above has already run, so a
                        ' failed row is simply missing afterwards.
                        Try

                            ' The position is incremented before the insert, so a line that then
                            ' fails still advances the progress shown to listeners.
                            linkedtxnrecs += 1
                            ' Example: if the first pass wrote two bills holding 3 and 2 linked
                            ' transactions, LinkedTxnCnt is 5. This pass then raises (1,5), (2,5),
                            ' (3,5) for the first bill and (1,5), (2,5) for the second, because
                            ' the position restarts per bill.
                            RaiseEvent ChildRecordEvent(linkedtxnrecs, LinkedTxnCnt)

                            sqlWhat = ""
                            sqlValue = ""
                            sqlStmt = "INSERT INTO linkedtxnret ( "
                            ' Each linked transaction gets its own command object, so no parameter
                            ' of the previous line is carried into this one.
                            commandAccess = New OleDbCommand()

                            With commandAccess
                                .Parameters.Clear()


                                ' This TxnID belongs to the linked transaction itself, not to the
                                ' bill. This method never copies the bill's TxnID into child rows.
                                ' PARENT_IDKEY is written exactly as the line object carries it.
                                If _linkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", _linkedTxn.TxnID)
                                    sqlWhat = sqlWhat & "TxnID"
                                    sqlValue = sqlValue & "@TxnID"
                                End If

                                If _linkedTxn.TxnType <> "" Then
                                    ' TxnType and LinkType are stored as plain text, with no
                                    ' conversion or check.
                                    .Parameters.AddWithValue("@TxnType", _linkedTxn.TxnType)
                                    sqlWhat = sqlWhat & ",TxnType"
                                    sqlValue = sqlValue & ",@TxnType"
                                End If

                                If _linkedTxn.TxnDate <> "" Then
                                    ' A linked transaction date that cannot be parsed fails only
                                    ' this line, not the bill or the other lines.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_linkedTxn.TxnDate))
                                    sqlWhat = sqlWhat & ",TxnDate"
                                    sqlValue = sqlValue & ",@TxnDate"
                                End If

                                If _linkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _linkedTxn.RefNumber)
                                    sqlWhat = sqlWhat & ",RefNumber"
                                    sqlValue = sqlValue & ",@RefNumber"
                                End If

                                If _linkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _linkedTxn.LinkType)
                                    sqlWhat = sqlWhat & ",LinkType"
                                    sqlValue = sqlValue & ",@LinkType"
                                End If

                                If _linkedTxn.Amount <> "" Then
                                    ' The linked amount is parsed as Decimal under the current
                                    ' culture. Unreadable text loses only this line.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_linkedTxn.Amount))
                                    sqlWhat = sqlWhat & ",Amount"
                                    sqlValue = sqlValue & ",@Amount"
                                End If

                                If _linkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY ties the line to a bill only if the line object
                                    ' carries the bill's key. This method inserts whatever value
                                    ' it holds and omits the column when it is empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _linkedTxn.PARENT_IDKEY)
                                    sqlWhat = sqlWhat & ",PARENT_IDKEY"
                                    sqlValue = sqlValue & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum -1 means not set and leaves the column out of the INSERT.
                                ' Zero and every other value are written, passed as text.
                                If _linkedTxn.SeqNum <> -1 Then
                                    ' Because a String is passed, AddWithValue sends a text
                                    ' parameter whatever the column type is.
                                    .Parameters.AddWithValue("@SeqNum", _linkedTxn.SeqNum.ToString)
                                    sqlWhat = sqlWhat & ",SeqNum"
                                    sqlValue = sqlValue & ",@SeqNum"
                                End If

                                ' Example with TxnID, TxnType and SeqNum 0: "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@SeqNum )", with the two strings and the text
                                ' "0" bound in that order.
                                sqlStmt = sqlStmt & sqlWhat & " ) VALUES ( " & sqlValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStmt
                            End With

                            ' Nothing counts successful child inserts. Neither gRowsAdded nor
                            ' gRowsUpdated changes in the child passes.
                            commandAccess.ExecuteNonQuery()

                        Catch ex As Exception

                            ' Logged under the linked transaction's own TxnID. The bill's TxnID
                            ' does not appear in the message.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _linkedTxn.TxnID & ". " & sqlStmt & " " & ex.Message, gMyName, False)
                            ' NewError files the failure under the literal label "LinkedTxn", with
                            ' the line's own TxnID as the key.
                            NewError("LinkedTxn", "Populating Access", ex.Message, _linkedTxn.TxnID)

                        End Try

                    Next

                    ' This end marker sits inside the per-bill If. Listeners therefore receive one
                    ' ChildTableEvent("LinkedTxn") and one ChildTableEvent("") for each bill that
                    ' has linked transactions, not one pair for the whole table.
                    RaiseEvent ChildTableEvent("")
                End If
            Next


            '3rd expenseLineRetList -----------------------------------------------------------

            For Each _bill In _billList

                ' The cancel check runs only for bills that have expense lines. Rows from earlier
                ' passes stay written.
                If _bill.expenseLineRetList.Count > 0 Then

                    ' Bills without expense lines skip both the cancel check and the status
                    ' events. A cancel during this pass is noticed only at the next bill that has
                    ' expense lines.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Replaces this bill's expense lines rather than adding to them. Bills with no
                    ' expense lines skip the delete.
                    Call DeleteChildRecordFromDB("expenselineret", _bill.TxnID)

                    ' The table event comes after the delete, so listeners are told the table name
                    ' only once the old lines are gone.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    ' linetxnrecs restarts at 0 for each bill, while ExpenseLineRetCnt keeps the
                    ' total from the first pass.
                    Dim linetxnrecs As Long = 0

                    For Each _expenseLineRet In _bill.expenseLineRetList

                        ' Each expense line has its own Try, so a conversion or database error
                        ' loses only that line.
                        Try

                            linetxnrecs += 1
                            ' Example: bills A, B and C hold 4, 1 and 2 expense lines, and C's
                            ' bill row failed in the first pass, so ExpenseLineRetCnt is 5. This
                            ' pass still writes all 7 lines and raises (1,5) through (4,5) for A,
                            ' (1,5) for B and (1,5), (2,5) for C.
                            RaiseEvent ChildRecordEvent(linetxnrecs, ExpenseLineRetCnt)

                            sqlWhat = ""
                            sqlValue = ""
                            ' The table name is fixed in the text. The column list is appended to
                            ' it and closed after the last optional column.
                            sqlStmt = "INSERT INTO expenselineret ( "
                            commandAccess = New OleDbCommand()

                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a leading comma. The columns
                                ' after it append with one.
                                If _expenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID identifies the expense line, and the Catch logs
                                    ' and files the error under it.
                                    .Parameters.AddWithValue("@TxnLineID", _expenseLineRet.TxnLineID)
                                    sqlWhat = sqlWhat & "TxnLineID"
                                    sqlValue = sqlValue & "@TxnLineID"
                                End If

                                If _expenseLineRet.AccountRef_ListID <> "" Then
                                    ' The account pair is stored as text, and either half may be
                                    ' present without the other.
                                    .Parameters.AddWithValue("@AccountRef_ListID", _expenseLineRet.AccountRef_ListID)
                                    sqlWhat = sqlWhat & ",AccountRef_ListID"
                                    sqlValue = sqlValue & ",@AccountRef_ListID"
                                End If

                                If _expenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", _expenseLineRet.AccountRef_FullName)
                                    sqlWhat = sqlWhat & ",AccountRef_FullName"
                                    sqlValue = sqlValue & ",@AccountRef_FullName"
                                End If

                                If _expenseLineRet.Amount <> "" Then
                                    ' Amount is parsed with Convert.ToDecimal under the current
                                    ' culture. An unreadable amount loses only this expense line.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_expenseLineRet.Amount))
                                    sqlWhat = sqlWhat & ",Amount"
                                    sqlValue = sqlValue & ",@Amount"
                                End If

                                If _expenseLineRet.Memo <> "" Then
                                    ' The Memo column is bracketed and bound under @FooMemo, as in
                                    ' the bill statements.
                                    .Parameters.AddWithValue("@FooMemo", _expenseLineRet.Memo)
                                    sqlWhat = sqlWhat & ",[Memo]"
                                    sqlValue = sqlValue & ",@FooMemo"
                                End If

                                If _expenseLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer and class pairs below are each optional and are
                                    ' inserted half by half, with no DBNull branch.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _expenseLineRet.CustomerRef_ListID)
                                    sqlWhat = sqlWhat & ",CustomerRef_ListID"
                                    sqlValue = sqlValue & ",@CustomerRef_ListID"
                                End If

                                If _expenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _expenseLineRet.CustomerRef_FullName)
                                    sqlWhat = sqlWhat & ",CustomerRef_FullName"
                                    sqlValue = sqlValue & ",@CustomerRef_FullName"
                                End If

                                If _expenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _expenseLineRet.ClassRef_ListID)
                                    sqlWhat = sqlWhat & ",ClassRef_ListID"
                                    sqlValue = sqlValue & ",@ClassRef_ListID"
                                End If

                                If _expenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _expenseLineRet.ClassRef_FullName)
                                    sqlWhat = sqlWhat & ",ClassRef_FullName"
                                    sqlValue = sqlValue & ",@ClassRef_FullName"
                                End If

                                If _expenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code is separate from the bill's own
                                    ' sales tax code and is inserted only when present.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _expenseLineRet.SalesTaxCodeRef_ListID)
                                    sqlWhat = sqlWhat & ",SalesTaxCodeRef_ListID"
                                    sqlValue = sqlValue & ",@SalesTaxCodeRef_ListID"
                                End If

                                If _expenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _expenseLineRet.SalesTaxCodeRef_FullName)
                                    sqlWhat = sqlWhat & ",SalesTaxCodeRef_FullName"
                                    sqlValue = sqlValue & ",@SalesTaxCodeRef_FullName"
                                End If

                                If _expenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is stored as the text the line carries. No
                                    ' conversion or check is made here.
                                    .Parameters.AddWithValue("@BillableStatus", _expenseLineRet.BillableStatus)
                                    sqlWhat = sqlWhat & ",BillableStatus"
                                    sqlValue = sqlValue & ",@BillableStatus"
                                End If

                                If _expenseLineRet.SalesRepRef_ListID <> "" Then
                                    ' The sales rep pair closes the reference columns. The custom
                                    ' fields follow in numeric order.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _expenseLineRet.SalesRepRef_ListID)
                                    sqlWhat = sqlWhat & ",SalesRepRef_ListID"
                                    sqlValue = sqlValue & ",@SalesRepRef_ListID"
                                End If

                                If _expenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _expenseLineRet.SalesRepRef_FullName)
                                    sqlWhat = sqlWhat & ",SalesRepRef_FullName"
                                    sqlValue = sqlValue & ",@SalesRepRef_FullName"
                                End If

                                ' Custom fields are written as text with no conversion, and only
                                ' when non-empty.
                                If _expenseLineRet.CustomField1 <> "" Then
                                    ' The fifteen custom field blocks differ only in their number.
                                    ' A new field needs the same paired parameter, column and
                                    ' placeholder here and in both item line loops and the group
                                    ' line pass.
                                    .Parameters.AddWithValue("@CustomField1", _expenseLineRet.CustomField1)
                                    sqlWhat = sqlWhat & ",CustomField1"
                                    sqlValue = sqlValue & ",@CustomField1"
                                End If

                                If _expenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _expenseLineRet.CustomField2)
                                    sqlWhat = sqlWhat & ",CustomField2"
                                    sqlValue = sqlValue & ",@CustomField2"
                                End If

                                If _expenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _expenseLineRet.CustomField3)
                                    sqlWhat = sqlWhat & ",CustomField3"
                                    sqlValue = sqlValue & ",@CustomField3"
                                End If

                                If _expenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _expenseLineRet.CustomField4)
                                    sqlWhat = sqlWhat & ",CustomField4"
                                    sqlValue = sqlValue & ",@CustomField4"
                                End If

                                If _expenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _expenseLineRet.CustomField5)
                                    sqlWhat = sqlWhat & ",CustomField5"
                                    sqlValue = sqlValue & ",@CustomField5"
                                End If

                                If _expenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _expenseLineRet.CustomField6)
                                    sqlWhat = sqlWhat & ",CustomField6"
                                    sqlValue = sqlValue & ",@CustomField6"
                                End If

                                If _expenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _expenseLineRet.CustomField7)
                                    sqlWhat = sqlWhat & ",CustomField7"
                                    sqlValue = sqlValue & ",@CustomField7"
                                End If

                                If _expenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _expenseLineRet.CustomField8)
                                    sqlWhat = sqlWhat & ",CustomField8"
                                    sqlValue = sqlValue & ",@CustomField8"
                                End If

                                If _expenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _expenseLineRet.CustomField9)
                                    sqlWhat = sqlWhat & ",CustomField9"
                                    sqlValue = sqlValue & ",@CustomField9"
                                End If

                                If _expenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _expenseLineRet.CustomField10)
                                    sqlWhat = sqlWhat & ",CustomField10"
                                    sqlValue = sqlValue & ",@CustomField10"
                                End If

                                If _expenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _expenseLineRet.CustomField11)
                                    sqlWhat = sqlWhat & ",CustomField11"
                                    sqlValue = sqlValue & ",@CustomField11"
                                End If

                                If _expenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _expenseLineRet.CustomField12)
                                    sqlWhat = sqlWhat & ",CustomField12"
                                    sqlValue = sqlValue & ",@CustomField12"
                                End If

                                If _expenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _expenseLineRet.CustomField13)
                                    sqlWhat = sqlWhat & ",CustomField13"
                                    sqlValue = sqlValue & ",@CustomField13"
                                End If

                                If _expenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _expenseLineRet.CustomField14)
                                    sqlWhat = sqlWhat & ",CustomField14"
                                    sqlValue = sqlValue & ",@CustomField14"
                                End If

                                If _expenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _expenseLineRet.CustomField15)
                                    sqlWhat = sqlWhat & ",CustomField15"
                                    sqlValue = sqlValue & ",@CustomField15"
                                End If

                                If _expenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is inserted exactly as the line object carries
                                    ' it, as in the linked transaction pass.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _expenseLineRet.PARENT_IDKEY)
                                    sqlWhat = sqlWhat & ",PARENT_IDKEY"
                                    sqlValue = sqlValue & ",@PARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out. Any other value is written as text.
                                If _expenseLineRet.SeqNum <> -1 Then
                                    ' SeqNum is the last column in every child INSERT. Its
                                    ' placeholder closes the value list and its parameter is bound
                                    ' last.
                                    .Parameters.AddWithValue("@SeqNum", _expenseLineRet.SeqNum.ToString)
                                    sqlWhat = sqlWhat & ",SeqNum"
                                    sqlValue = sqlValue & ",@SeqNum"
                                End If

                                ' Example with TxnLineID, Amount and SeqNum 2: "INSERT INTO
                                ' expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )", with a String, a Decimal and the
                                ' text "2" bound in that order.
                                sqlStmt = sqlStmt & sqlWhat & " ) VALUES ( " & sqlValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStmt
                            End With

                            ' A failure here skips only this expense line. The loop goes on with
                            ' the next line of the same bill.
                            commandAccess.ExecuteNonQuery()

                        Catch ex As Exception

                            ' Logged by TxnLineID. A failed line does not stop the remaining lines
                            ' of this bill.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & _expenseLineRet.TxnLineID & ". " & sqlStmt & " " & ex.Message, gMyName, False)
                            ' The error is filed under "ExpenseLineRet" with the TxnLineID as the
                            ' key, so errors from this pass can be told apart from bill errors
                            ' filed under TableNameQB.
                            NewError("ExpenseLineRet", "Populating Access", ex.Message, _expenseLineRet.TxnLineID)

                        End Try

                    Next

                    ' The end marker is raised once per bill that has expense lines, after all of
                    ' its lines have been tried.
                    RaiseEvent ChildTableEvent("")

                End If
            Next


            '4th itemLineRetList -----------------------------------------------------------

            For Each _bill In _billList

                ' itemlineret also receives the item lines nested inside item groups. The next
                ' pass deletes and inserts those under each group line's TxnLineID, not under the
                ' bill's TxnID.
                If _bill.itemLineRetList.Count > 0 Then

                    ' Rows written by the first three passes stay in place when a cancel is seen
                    ' here.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Clears this bill's item lines before inserting its current ones. The delete
                    ' is outside any Try, as in the other passes.
                    Call DeleteChildRecordFromDB("itemlineret", _bill.TxnID)

                    ' Only bills with item lines raise this table event, after their old item
                    ' lines have been deleted.
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    ' itemtxnrecs restarts at 0 for each bill and counts only lines held directly
                    ' by the bill.
                    Dim itemtxnrecs As Long = 0

                    For Each _itemLine In _bill.itemLineRetList

                        ' Each item line gets its own Try. In the group pass, by contrast, one Try
                        ' covers a whole group.
                        Try
                            itemtxnrecs += 1
                            ' The total passed here counts only this pass's lines, so the position
                            ' and the total refer to the same set of lines.
                            RaiseEvent ChildRecordEvent(itemtxnrecs, ItemLineRetCnt)

                            sqlWhat = ""
                            sqlValue = ""
                            ' The statement always targets itemlineret. Item lines nested in
                            ' groups are written to the same table later, by the group pass.
                            sqlStmt = "INSERT INTO itemlineret ( "
                            commandAccess = New OleDbCommand()

                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a leading comma, as in the
                                ' other child inserts.
                                If _itemLine.TxnLineID <> "" Then
                                    ' TxnLineID is also the key under which a failure of this line
                                    ' is logged and filed.
                                    .Parameters.AddWithValue("@TxnLineID", _itemLine.TxnLineID)
                                    sqlWhat = sqlWhat & "TxnLineID"
                                    sqlValue = sqlValue & "@TxnLineID"
                                End If

                                If _itemLine.ItemRef_ListID <> "" Then
                                    ' Each half of the item reference is stored independently when
                                    ' present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", _itemLine.ItemRef_ListID)
                                    sqlWhat = sqlWhat & ",ItemRef_ListID"
                                    sqlValue = sqlValue & ",@ItemRef_ListID"
                                End If

                                If _itemLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _itemLine.ItemRef_FullName)
                                    sqlWhat = sqlWhat & ",ItemRef_FullName"
                                    sqlValue = sqlValue & ",@ItemRef_FullName"
                                End If

                                If _itemLine.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _itemLine.SalesRepRef_ListID)
                                    sqlWhat = sqlWhat & ",SalesRepRef_ListID"
                                    sqlValue = sqlValue & ",@SalesRepRef_ListID"
                                End If

                                If _itemLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _itemLine.SalesRepRef_FullName)
                                    sqlWhat = sqlWhat & ",SalesRepRef_FullName"
                                    sqlValue = sqlValue & ",@SalesRepRef_FullName"
                                End If

                                If _itemLine.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location pairs are each optional
                                    ' and independent of one another.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _itemLine.InvSiteRef_ListID)
                                    sqlWhat = sqlWhat & ",InvSiteRef_ListID"
                                    sqlValue = sqlValue & ",@InvSiteRef_ListID"
                                End If

                                If _itemLine.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _itemLine.InvSiteRef_FullName)
                                    sqlWhat = sqlWhat & ",InvSiteRef_FullName"
                                    sqlValue = sqlValue & ",@InvSiteRef_FullName"
                                End If
                                If _itemLine.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _itemLine.InvSiteLocRef_ListID)
                                    sqlWhat = sqlWhat & ",InvSiteLocRef_ListID"
                                    sqlValue = sqlValue & ",@InvSiteLocRef_ListID"
                                End If

                                If _itemLine.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _itemLine.InvSiteLocRef_FullName)
                                    sqlWhat = sqlWhat & ",InvSiteLocRef_FullName"
                                    sqlValue = sqlValue & ",@InvSiteLocRef_FullName"
                                End If

                                If _itemLine.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are stored as text without
                                    ' conversion.
                                    .Parameters.AddWithValue("@SerialNumber", _itemLine.SerialNumber)
                                    sqlWhat = sqlWhat & ",SerialNumber"
                                    sqlValue = sqlValue & ",@SerialNumber"
                                End If

                                If _itemLine.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _itemLine.LotNumber)
                                    sqlWhat = sqlWhat & ",LotNumber"
                                    sqlValue = sqlValue & ",@LotNumber"
                                End If

                                ' Desc is bracketed because DESC is a reserved word in Access SQL.
                                If _itemLine.Desc <> "" Then
                                    ' Desc is bound under @FooDesc. As with Memo, the placeholder
                                    ' only has to stand in the right position.
                                    .Parameters.AddWithValue("@FooDesc", _itemLine.Desc)
                                    sqlWhat = sqlWhat & ",[Desc]"
                                    sqlValue = sqlValue & ",@FooDesc"
                                End If

                                If _itemLine.Quantity <> "" Then
                                    ' Quantity is parsed as Decimal, so fractional quantities are
                                    ' kept. Text the current culture cannot read fails this line
                                    ' only.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemLine.Quantity))
                                    sqlWhat = sqlWhat & ",Quantity"
                                    sqlValue = sqlValue & ",@Quantity"
                                End If

                                If _itemLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text. This code does not check it
                                    ' against the OverrideUOMSetRef pair.
                                    .Parameters.AddWithValue("@UnitOfMeasure", _itemLine.UnitOfMeasure)
                                    sqlWhat = sqlWhat & ",UnitOfMeasure"
                                    sqlValue = sqlValue & ",@UnitOfMeasure"
                                End If

                                If _itemLine.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemLine.OverrideUOMSetRef_ListID)
                                    sqlWhat = sqlWhat & ",OverrideUOMSetRef_ListID"
                                    sqlValue = sqlValue & ",@OverrideUOMSetRef_ListID"
                                End If

                                If _itemLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemLine.OverrideUOMSetRef_FullName)
                                    sqlWhat = sqlWhat & ",OverrideUOMSetRef_FullName"
                                    sqlValue = sqlValue & ",@OverrideUOMSetRef_FullName"
                                End If

                                If _itemLine.Cost <> "" Then
                                    ' Cost and Amount are parsed separately. This code does not
                                    ' check that Amount agrees with Cost and Quantity.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_itemLine.Cost))
                                    sqlWhat = sqlWhat & ",Cost"
                                    sqlValue = sqlValue & ",@Cost"
                                End If

                                If _itemLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_itemLine.Amount))
                                    sqlWhat = sqlWhat & ",Amount"
                                    sqlValue = sqlValue & ",@Amount"
                                End If

                                If _itemLine.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _itemLine.CustomerRef_ListID)
                                    sqlWhat = sqlWhat & ",CustomerRef_ListID"
                                    sqlValue = sqlValue & ",@CustomerRef_ListID"
                                End If

                                If _itemLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _itemLine.CustomerRef_FullName)
                                    sqlWhat = sqlWhat & ",CustomerRef_FullName"
                                    sqlValue = sqlValue & ",@CustomerRef_FullName"
                                End If

                                If _itemLine.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _itemLine.ClassRef_ListID)
                                    sqlWhat = sqlWhat & ",ClassRef_ListID"
                                    sqlValue = sqlValue & ",@ClassRef_ListID"
                                End If

                                If _itemLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _itemLine.ClassRef_FullName)
                                    sqlWhat = sqlWhat & ",ClassRef_FullName"
                                    sqlValue = sqlValue & ",@ClassRef_FullName"
                                End If

                                If _itemLine.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _itemLine.SalesTaxCodeRef_ListID)
                                    sqlWhat = sqlWhat & ",SalesTaxCodeRef_ListID"
                                    sqlValue = sqlValue & ",@SalesTaxCodeRef_ListID"
                                End If

                                If _itemLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _itemLine.SalesTaxCodeRef_FullName)
                                    sqlWhat = sqlWhat & ",SalesTaxCodeRef_FullName"
                                    sqlValue = sqlValue & ",@SalesTaxCodeRef_FullName"
                                End If

                                If _itemLine.BillableStatus <> "" Then
                                    ' BillableStatus is stored as text, as in the expense lines.
                                    .Parameters.AddWithValue("@BillableStatus", _itemLine.BillableStatus)
                                    sqlWhat = sqlWhat & ",BillableStatus"
                                    sqlValue = sqlValue & ",@BillableStatus"
                                End If

                                If _itemLine.LinkedTxnID <> "" Then
                                    ' LinkedTxnID and LinkedTxnLineID are stored as given. Nothing
                                    ' here checks that they match a row written in the linked
                                    ' transaction pass.
                                    .Parameters.AddWithValue("@LinkedTxnID", _itemLine.LinkedTxnID)
                                    sqlWhat = sqlWhat & ",LinkedTxnID"
                                    sqlValue = sqlValue & ",@LinkedTxnID"
                                End If

                                If _itemLine.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", _itemLine.LinkedTxnLineID)
                                    sqlWhat = sqlWhat & ",LinkedTxnLineID"
                                    sqlValue = sqlValue & ",@LinkedTxnLineID"
                                End If

                                If _itemLine.CustomField1 <> "" Then
                                    ' The custom fields must stay in step with the same fields in
                                    ' the nested item line loop of the group pass, which builds
                                    ' the same column list.
                                    .Parameters.AddWithValue("@CustomField1", _itemLine.CustomField1)
                                    sqlWhat = sqlWhat & ",CustomField1"
                                    sqlValue = sqlValue & ",@CustomField1"
                                End If

                                If _itemLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _itemLine.CustomField2)
                                    sqlWhat = sqlWhat & ",CustomField2"
                                    sqlValue = sqlValue & ",@CustomField2"
                                End If

                                If _itemLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _itemLine.CustomField3)
                                    sqlWhat = sqlWhat & ",CustomField3"
                                    sqlValue = sqlValue & ",@CustomField3"
                                End If

                                If _itemLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _itemLine.CustomField4)
                                    sqlWhat = sqlWhat & ",CustomField4"
                                    sqlValue = sqlValue & ",@CustomField4"
                                End If

                                If _itemLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _itemLine.CustomField5)
                                    sqlWhat = sqlWhat & ",CustomField5"
                                    sqlValue = sqlValue & ",@CustomField5"
                                End If

                                If _itemLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _itemLine.CustomField6)
                                    sqlWhat = sqlWhat & ",CustomField6"
                                    sqlValue = sqlValue & ",@CustomField6"
                                End If

                                If _itemLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _itemLine.CustomField7)
                                    sqlWhat = sqlWhat & ",CustomField7"
                                    sqlValue = sqlValue & ",@CustomField7"
                                End If

                                If _itemLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _itemLine.CustomField8)
                                    sqlWhat = sqlWhat & ",CustomField8"
                                    sqlValue = sqlValue & ",@CustomField8"
                                End If

                                If _itemLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _itemLine.CustomField9)
                                    sqlWhat = sqlWhat & ",CustomField9"
                                    sqlValue = sqlValue & ",@CustomField9"
                                End If

                                If _itemLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _itemLine.CustomField10)
                                    sqlWhat = sqlWhat & ",CustomField10"
                                    sqlValue = sqlValue & ",@CustomField10"
                                End If

                                If _itemLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _itemLine.CustomField11)
                                    sqlWhat = sqlWhat & ",CustomField11"
                                    sqlValue = sqlValue & ",@CustomField11"
                                End If

                                If _itemLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _itemLine.CustomField12)
                                    sqlWhat = sqlWhat & ",CustomField12"
                                    sqlValue = sqlValue & ",@CustomField12"
                                End If

                                If _itemLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _itemLine.CustomField13)
                                    sqlWhat = sqlWhat & ",CustomField13"
                                    sqlValue = sqlValue & ",@CustomField13"
                                End If

                                If _itemLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _itemLine.CustomField14)
                                    sqlWhat = sqlWhat & ",CustomField14"
                                    sqlValue = sqlValue & ",@CustomField14"
                                End If

                                If _itemLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _itemLine.CustomField15)
                                    sqlWhat = sqlWhat & ",CustomField15"
                                    sqlValue = sqlValue & ",@CustomField15"
                                End If

                                If _itemLine.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is inserted as carried by the line, and the
                                    ' column is left out when it is empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemLine.PARENT_IDKEY)
                                    sqlWhat = sqlWhat & ",PARENT_IDKEY"
                                    sqlValue = sqlValue & ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written as the line object carries it. This
                                ' method does not derive it from the group line.
                                If _itemLine.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _itemLine.GroupPARENT_IDKEY)
                                    sqlWhat = sqlWhat & ",GroupPARENT_IDKEY"
                                    sqlValue = sqlValue & ",@GroupPARENT_IDKEY"
                                End If

                                If _itemLine.SeqNum <> -1 Then
                                    ' SeqNum -1 leaves the column out. Any other value is sent as
                                    ' its text form.
                                    .Parameters.AddWithValue("@SeqNum", _itemLine.SeqNum.ToString)
                                    sqlWhat = sqlWhat & ",SeqNum"
                                    sqlValue = sqlValue & ",@SeqNum"
                                End If

                                ' Example with TxnLineID, Quantity and Amount: "INSERT INTO
                                ' itemlineret ( TxnLineID,Quantity,Amount ) VALUES (
                                ' @TxnLineID,@Quantity,@Amount )", with one String and two
                                ' Decimals bound in that order.
                                sqlStmt = sqlStmt & sqlWhat & " ) VALUES ( " & sqlValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStmt
                            End With

                            ' A failure here skips only this item line. The loop continues with
                            ' the next one.
                            commandAccess.ExecuteNonQuery()

                        Catch ex As Exception

                            ' Logged by the item line's TxnLineID together with the statement text
                            ' built for it.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & _itemLine.TxnLineID & ". " & sqlStmt & " " & ex.Message, gMyName, False)
                            ' Filed under "ItemLineRet". Failures of nested item lines in the
                            ' group pass are filed under "ItemGroupLine" instead.
                            NewError("ItemLineRet", "Populating Access", ex.Message, _itemLine.TxnLineID)

                        End Try

                    Next

                    ' The end marker closes this bill's item line block. The next bill with item
                    ' lines opens a new one.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            '5th Item Group Lines ---------------------------------------------------------------------------------

            For Each _bill In _billList

                ' Bills without group lines skip this block, including the delete.
                If _bill.itemGroupLineRetList.Count > 0 Then

                    ' This is the last cancel check in the method. After it, each group and its
                    ' nested lines run without being interrupted by gCancel.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Replaces this bill's group lines. The nested item lines are cleared
                    ' separately, per group line.
                    Call DeleteChildRecordFromDB("itemgrouplineret", _bill.TxnID)

                    ' The table event is raised once per bill with group lines. No separate event
                    ' announces the nested item lines written into itemlineret.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' itemgrouptxnrecs restarts at 0 for each bill and counts group lines only.
                    Dim itemgrouptxnrecs As Long = 0

                    For Each _itemGroupLine In _bill.itemGroupLineRetList

                        ' One Try covers the group row and all of its nested item lines. If the
                        ' group insert fails, none of its item lines are written. If one nested
                        ' item line fails, the remaining item lines of that group are skipped. In
                        ' both cases the error is logged against the group line's TxnLineID under
                        ' "ItemGroupLine", not against the item line.
                        Try
                            ' The position is incremented before the group insert, so a group that
                            ' then fails still advances the progress count.
                            itemgrouptxnrecs += 1
                            ' Progress counts group lines only. The nested item lines raise no
                            ' ChildRecordEvent.
                            RaiseEvent ChildRecordEvent(itemgrouptxnrecs, ItemGroupLineRetCnt)

                            sqlWhat = ""
                            sqlValue = ""
                            ' The group row and its nested item lines share sqlStmt, so only the
                            ' most recent statement text is available to the Catch.
                            sqlStmt = "INSERT INTO itemgrouplineret ( "
                            commandAccess = New OleDbCommand()

                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a leading comma. The group
                                ' row is inserted before its nested item lines.
                                If _itemGroupLine.TxnLineID <> "" Then
                                    ' When present, TxnLineID opens both lists. It is also the key
                                    ' used later to clear and rewrite the nested item lines.
                                    .Parameters.AddWithValue("@TxnLineID", _itemGroupLine.TxnLineID)
                                    sqlWhat = sqlWhat & "TxnLineID"
                                    sqlValue = sqlValue & "@TxnLineID"
                                End If

                                If _itemGroupLine.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _itemGroupLine.ItemRef_ListID)
                                    sqlWhat = sqlWhat & ",ItemRef_ListID"
                                    sqlValue = sqlValue & ",@ItemRef_ListID"
                                End If

                                If _itemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _itemGroupLine.ItemRef_FullName)
                                    sqlWhat = sqlWhat & ",ItemRef_FullName"
                                    sqlValue = sqlValue & ",@ItemRef_FullName"
                                End If

                                If _itemGroupLine.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference pair is stored next to the item
                                    ' reference pair, and each half is optional.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _itemGroupLine.ItemGroupRef_ListID)
                                    sqlWhat = sqlWhat & ",ItemGroupRef_ListID"
                                    sqlValue = sqlValue & ",@ItemGroupRef_ListID"
                                End If

                                If _itemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _itemGroupLine.ItemGroupRef_FullName)
                                    sqlWhat = sqlWhat & ",ItemGroupRef_FullName"
                                    sqlValue = sqlValue & ",@ItemGroupRef_FullName"
                                End If

                                If _itemGroupLine.Desc <> "" Then
                                    ' Desc is bracketed and bound under @FooDesc, the same as in
                                    ' item lines.
                                    .Parameters.AddWithValue("@FooDesc", _itemGroupLine.Desc)
                                    sqlWhat = sqlWhat & ",[Desc]"
                                    sqlValue = sqlValue & ",@FooDesc"
                                End If

                                If _itemGroupLine.Quantity <> "" Then
                                    ' The group's Quantity is parsed as Decimal under the current
                                    ' culture, and a failure here skips the whole group, nested
                                    ' lines included.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemGroupLine.Quantity))
                                    sqlWhat = sqlWhat & ",Quantity"
                                    sqlValue = sqlValue & ",@Quantity"
                                End If

                                If _itemGroupLine.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _itemGroupLine.UnitOfMeasure)
                                    sqlWhat = sqlWhat & ",UnitOfMeasure"
                                    sqlValue = sqlValue & ",@UnitOfMeasure"
                                End If

                                If _itemGroupLine.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemGroupLine.OverrideUOMSetRef_ListID)
                                    sqlWhat = sqlWhat & ",OverrideUOMSetRef_ListID"
                                    sqlValue = sqlValue & ",@OverrideUOMSetRef_ListID"
                                End If

                                If _itemGroupLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemGroupLine.OverrideUOMSetRef_FullName)
                                    sqlWhat = sqlWhat & ",OverrideUOMSetRef_FullName"
                                    sqlValue = sqlValue & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' TotalAmount goes through Convert.ToDecimal with the current
                                ' culture, like the other amounts.
                                If _itemGroupLine.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_itemGroupLine.TotalAmount))
                                    sqlWhat = sqlWhat & ",TotalAmount"
                                    sqlValue = sqlValue & ",@TotalAmount"
                                End If

                                If _itemGroupLine.CustomField1 <> "" Then
                                    ' Group lines carry the same fifteen custom fields as item
                                    ' lines, each inserted only when non-empty.
                                    .Parameters.AddWithValue("@CustomField1", _itemGroupLine.CustomField1)
                                    sqlWhat = sqlWhat & ",CustomField1"
                                    sqlValue = sqlValue & ",@CustomField1"
                                End If

                                If _itemGroupLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _itemGroupLine.CustomField2)
                                    sqlWhat = sqlWhat & ",CustomField2"
                                    sqlValue = sqlValue & ",@CustomField2"
                                End If

                                If _itemGroupLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _itemGroupLine.CustomField3)
                                    sqlWhat = sqlWhat & ",CustomField3"
                                    sqlValue = sqlValue & ",@CustomField3"
                                End If

                                If _itemGroupLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _itemGroupLine.CustomField4)
                                    sqlWhat = sqlWhat & ",CustomField4"
                                    sqlValue = sqlValue & ",@CustomField4"
                                End If

                                If _itemGroupLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _itemGroupLine.CustomField5)
                                    sqlWhat = sqlWhat & ",CustomField5"
                                    sqlValue = sqlValue & ",@CustomField5"
                                End If

                                If _itemGroupLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _itemGroupLine.CustomField6)
                                    sqlWhat = sqlWhat & ",CustomField6"
                                    sqlValue = sqlValue & ",@CustomField6"
                                End If

                                If _itemGroupLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _itemGroupLine.CustomField7)
                                    sqlWhat = sqlWhat & ",CustomField7"
                                    sqlValue = sqlValue & ",@CustomField7"
                                End If

                                If _itemGroupLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _itemGroupLine.CustomField8)
                                    sqlWhat = sqlWhat & ",CustomField8"
                                    sqlValue = sqlValue & ",@CustomField8"
                                End If

                                If _itemGroupLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _itemGroupLine.CustomField9)
                                    sqlWhat = sqlWhat & ",CustomField9"
                                    sqlValue = sqlValue & ",@CustomField9"
                                End If

                                If _itemGroupLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _itemGroupLine.CustomField10)
                                    sqlWhat = sqlWhat & ",CustomField10"
                                    sqlValue = sqlValue & ",@CustomField10"
                                End If

                                If _itemGroupLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _itemGroupLine.CustomField11)
                                    sqlWhat = sqlWhat & ",CustomField11"
                                    sqlValue = sqlValue & ",@CustomField11"
                                End If

                                If _itemGroupLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _itemGroupLine.CustomField12)
                                    sqlWhat = sqlWhat & ",CustomField12"
                                    sqlValue = sqlValue & ",@CustomField12"
                                End If

                                If _itemGroupLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _itemGroupLine.CustomField13)
                                    sqlWhat = sqlWhat & ",CustomField13"
                                    sqlValue = sqlValue & ",@CustomField13"
                                End If

                                If _itemGroupLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _itemGroupLine.CustomField14)
                                    sqlWhat = sqlWhat & ",CustomField14"
                                    sqlValue = sqlValue & ",@CustomField14"
                                End If

                                If _itemGroupLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _itemGroupLine.CustomField15)
                                    sqlWhat = sqlWhat & ",CustomField15"
                                    sqlValue = sqlValue & ",@CustomField15"
                                End If

                                If _itemGroupLine.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is inserted as the group line carries it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemGroupLine.PARENT_IDKEY)
                                    sqlWhat = sqlWhat & ",PARENT_IDKEY"
                                    sqlValue = sqlValue & ",@PARENT_IDKEY"
                                End If

                                If _itemGroupLine.SeqNum <> -1 Then
                                    ' SeqNum -1 leaves the column out, as for the other child
                                    ' rows.
                                    .Parameters.AddWithValue("@SeqNum", _itemGroupLine.SeqNum.ToString)
                                    sqlWhat = sqlWhat & ",SeqNum"
                                    sqlValue = sqlValue & ",@SeqNum"
                                End If

                                ' Example with TxnLineID, Quantity and TotalAmount: "INSERT INTO
                                ' itemgrouplineret ( TxnLineID,Quantity,TotalAmount ) VALUES (
                                ' @TxnLineID,@Quantity,@TotalAmount )".
                                sqlStmt = sqlStmt & sqlWhat & " ) VALUES ( " & sqlValue & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlStmt
                            End With

                            ' If this insert throws, control reaches the Catch before the nested
                            ' delete runs, so the group's stored item lines are left as they were.
                            commandAccess.ExecuteNonQuery()

                            ' The nested item lines are replaced under the group line's TxnLineID
                            ' rather than the bill's TxnID. This runs only after the group row
                            ' insert has succeeded. It still runs when itemLineRetList is empty,
                            ' so the stored lines for that group are then cleared and nothing is
                            ' inserted in their place.
                            Call DeleteChildRecordFromDB("itemlineret", _itemGroupLine.TxnLineID)

                            ' The column handling here repeats the itemlineret pass above. The two
                            ' should be changed together when columns change.
                            For Each _itemLine In _itemGroupLine.itemLineRetList


                                ' The lists are cleared for each nested line. Otherwise the group
                                ' row's columns would lead the item line's column list.
                                sqlWhat = ""
                                sqlValue = ""
                                ' sqlStmt is reused here, so the Catch below logs the statement of
                                ' whichever nested item line failed. If the failure came before
                                ' any nested line was built, it logs the group row's statement.
                                sqlStmt = "INSERT INTO itemlineret ( "
                                ' Each nested line gets its own command, replacing the group's
                                ' command in the shared commandAccess field.
                                commandAccess = New OleDbCommand()

                                With commandAccess
                                    .Parameters.Clear()

                                    ' The nested line is built with the same columns and order as
                                    ' the top-level item line pass.
                                    If _itemLine.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", _itemLine.TxnLineID)
                                        sqlWhat = sqlWhat & "TxnLineID"
                                        sqlValue = sqlValue & "@TxnLineID"
                                    End If

                                    If _itemLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", _itemLine.ItemRef_ListID)
                                        sqlWhat = sqlWhat & ",ItemRef_ListID"
                                        sqlValue = sqlValue & ",@ItemRef_ListID"
                                    End If

                                    If _itemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", _itemLine.ItemRef_FullName)
                                        sqlWhat = sqlWhat & ",ItemRef_FullName"
                                        sqlValue = sqlValue & ",@ItemRef_FullName"
                                    End If

                                    If _itemLine.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", _itemLine.SalesRepRef_ListID)
                                        sqlWhat = sqlWhat & ",SalesRepRef_ListID"
                                        sqlValue = sqlValue & ",@SalesRepRef_ListID"
                                    End If

                                    If _itemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", _itemLine.SalesRepRef_FullName)
                                        sqlWhat = sqlWhat & ",SalesRepRef_FullName"
                                        sqlValue = sqlValue & ",@SalesRepRef_FullName"
                                    End If

                                    If _itemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", _itemLine.InvSiteRef_ListID)
                                        sqlWhat = sqlWhat & ",InvSiteRef_ListID"
                                        sqlValue = sqlValue & ",@InvSiteRef_ListID"
                                    End If

                                    If _itemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", _itemLine.InvSiteRef_FullName)
                                        sqlWhat = sqlWhat & ",InvSiteRef_FullName"
                                        sqlValue = sqlValue & ",@InvSiteRef_FullName"
                                    End If

                                    If _itemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _itemLine.InvSiteLocRef_ListID)
                                        sqlWhat = sqlWhat & ",InvSiteLocRef_ListID"
                                        sqlValue = sqlValue & ",@InvSiteLocRef_ListID"
                                    End If

                                    If _itemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _itemLine.InvSiteLocRef_FullName)
                                        sqlWhat = sqlWhat & ",InvSiteLocRef_FullName"
                                        sqlValue = sqlValue & ",@InvSiteLocRef_FullName"
                                    End If

                                    If _itemLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", _itemLine.SerialNumber)
                                        sqlWhat = sqlWhat & ",SerialNumber"
                                        sqlValue = sqlValue & ",@SerialNumber"
                                    End If

                                    If _itemLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", _itemLine.LotNumber)
                                        sqlWhat = sqlWhat & ",LotNumber"
                                        sqlValue = sqlValue & ",@LotNumber"
                                    End If

                                    If _itemLine.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", _itemLine.Desc)
                                        sqlWhat = sqlWhat & ",[Desc]"
                                        sqlValue = sqlValue & ",@FooDesc"
                                    End If

                                    If _itemLine.Quantity <> "" Then
                                        ' Nested quantities use the same Decimal parsing. A
                                        ' failure here also abandons the remaining nested lines of
                                        ' this group.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemLine.Quantity))
                                        sqlWhat = sqlWhat & ",Quantity"
                                        sqlValue = sqlValue & ",@Quantity"
                                    End If

                                    If _itemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", _itemLine.UnitOfMeasure)
                                        sqlWhat = sqlWhat & ",UnitOfMeasure"
                                        sqlValue = sqlValue & ",@UnitOfMeasure"
                                    End If

                                    If _itemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemLine.OverrideUOMSetRef_ListID)
                                        sqlWhat = sqlWhat & ",OverrideUOMSetRef_ListID"
                                        sqlValue = sqlValue & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If _itemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemLine.OverrideUOMSetRef_FullName)
                                        sqlWhat = sqlWhat & ",OverrideUOMSetRef_FullName"
                                        sqlValue = sqlValue & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If _itemLine.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_itemLine.Cost))
                                        sqlWhat = sqlWhat & ",Cost"
                                        sqlValue = sqlValue & ",@Cost"
                                    End If

                                    If _itemLine.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_itemLine.Amount))
                                        sqlWhat = sqlWhat & ",Amount"
                                        sqlValue = sqlValue & ",@Amount"
                                    End If

                                    If _itemLine.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", _itemLine.CustomerRef_ListID)
                                        sqlWhat = sqlWhat & ",CustomerRef_ListID"
                                        sqlValue = sqlValue & ",@CustomerRef_ListID"
                                    End If

                                    If _itemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", _itemLine.CustomerRef_FullName)
                                        sqlWhat = sqlWhat & ",CustomerRef_FullName"
                                        sqlValue = sqlValue & ",@CustomerRef_FullName"
                                    End If

                                    If _itemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", _itemLine.ClassRef_ListID)
                                        sqlWhat = sqlWhat & ",ClassRef_ListID"
                                        sqlValue = sqlValue & ",@ClassRef_ListID"
                                    End If

                                    If _itemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", _itemLine.ClassRef_FullName)
                                        sqlWhat = sqlWhat & ",ClassRef_FullName"
                                        sqlValue = sqlValue & ",@ClassRef_FullName"
                                    End If

                                    If _itemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _itemLine.SalesTaxCodeRef_ListID)
                                        sqlWhat = sqlWhat & ",SalesTaxCodeRef_ListID"
                                        sqlValue = sqlValue & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If _itemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _itemLine.SalesTaxCodeRef_FullName)
                                        sqlWhat = sqlWhat & ",SalesTaxCodeRef_FullName"
                                        sqlValue = sqlValue & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If _itemLine.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", _itemLine.BillableStatus)
                                        sqlWhat = sqlWhat & ",BillableStatus"
                                        sqlValue = sqlValue & ",@BillableStatus"
                                    End If

                                    If _itemLine.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", _itemLine.LinkedTxnID)
                                        sqlWhat = sqlWhat & ",LinkedTxnID"
                                        sqlValue = sqlValue & ",@LinkedTxnID"
                                    End If

                                    If _itemLine.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", _itemLine.LinkedTxnLineID)
                                        sqlWhat = sqlWhat & ",LinkedTxnLineID"
                                        sqlValue = sqlValue & ",@LinkedTxnLineID"
                                    End If

                                    If _itemLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", _itemLine.CustomField1)
                                        sqlWhat = sqlWhat & ",CustomField1"
                                        sqlValue = sqlValue & ",@CustomField1"
                                    End If

                                    If _itemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", _itemLine.CustomField2)
                                        sqlWhat = sqlWhat & ",CustomField2"
                                        sqlValue = sqlValue & ",@CustomField2"
                                    End If

                                    If _itemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", _itemLine.CustomField3)
                                        sqlWhat = sqlWhat & ",CustomField3"
                                        sqlValue = sqlValue & ",@CustomField3"
                                    End If

                                    If _itemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", _itemLine.CustomField4)
                                        sqlWhat = sqlWhat & ",CustomField4"
                                        sqlValue = sqlValue & ",@CustomField4"
                                    End If

                                    If _itemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", _itemLine.CustomField5)
                                        sqlWhat = sqlWhat & ",CustomField5"
                                        sqlValue = sqlValue & ",@CustomField5"
                                    End If

                                    If _itemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", _itemLine.CustomField6)
                                        sqlWhat = sqlWhat & ",CustomField6"
                                        sqlValue = sqlValue & ",@CustomField6"
                                    End If

                                    If _itemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", _itemLine.CustomField7)
                                        sqlWhat = sqlWhat & ",CustomField7"
                                        sqlValue = sqlValue & ",@CustomField7"
                                    End If

                                    If _itemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", _itemLine.CustomField8)
                                        sqlWhat = sqlWhat & ",CustomField8"
                                        sqlValue = sqlValue & ",@CustomField8"
                                    End If

                                    If _itemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", _itemLine.CustomField9)
                                        sqlWhat = sqlWhat & ",CustomField9"
                                        sqlValue = sqlValue & ",@CustomField9"
                                    End If

                                    If _itemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", _itemLine.CustomField10)
                                        sqlWhat = sqlWhat & ",CustomField10"
                                        sqlValue = sqlValue & ",@CustomField10"
                                    End If

                                    If _itemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", _itemLine.CustomField11)
                                        sqlWhat = sqlWhat & ",CustomField11"
                                        sqlValue = sqlValue & ",@CustomField11"
                                    End If

                                    If _itemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", _itemLine.CustomField12)
                                        sqlWhat = sqlWhat & ",CustomField12"
                                        sqlValue = sqlValue & ",@CustomField12"
                                    End If

                                    If _itemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", _itemLine.CustomField13)
                                        sqlWhat = sqlWhat & ",CustomField13"
                                        sqlValue = sqlValue & ",@CustomField13"
                                    End If

                                    If _itemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", _itemLine.CustomField14)
                                        sqlWhat = sqlWhat & ",CustomField14"
                                        sqlValue = sqlValue & ",@CustomField14"
                                    End If

                                    If _itemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", _itemLine.CustomField15)
                                        sqlWhat = sqlWhat & ",CustomField15"
                                        sqlValue = sqlValue & ",@CustomField15"
                                    End If

                                    If _itemLine.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY and GroupPARENT_IDKEY are both inserted as
                                        ' the nested line carries them. This loop does not fill
                                        ' GroupPARENT_IDKEY from the group line.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", _itemLine.PARENT_IDKEY)
                                        sqlWhat = sqlWhat & ",PARENT_IDKEY"
                                        sqlValue = sqlValue & ",@PARENT_IDKEY"
                                    End If

                                    If _itemLine.GroupPARENT_IDKEY <> "" Then
                                        ' An empty GroupPARENT_IDKEY leaves the column out, so the
                                        ' stored row then has the column default.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _itemLine.GroupPARENT_IDKEY)
                                        sqlWhat = sqlWhat & ",GroupPARENT_IDKEY"
                                        sqlValue = sqlValue & ",@GroupPARENT_IDKEY"
                                    End If

                                    If _itemLine.SeqNum <> -1 Then
                                        ' SeqNum is handled as in every other child insert: -1
                                        ' omits it, and anything else is sent as text.
                                        .Parameters.AddWithValue("@SeqNum", _itemLine.SeqNum.ToString)
                                        sqlWhat = sqlWhat & ",SeqNum"
                                        sqlValue = sqlValue & ",@SeqNum"
                                    End If

                                    ' The joined text has the same shape as the top-level item
                                    ' line INSERT, differing only in which values are present.
                                    sqlStmt = sqlStmt & sqlWhat & " ) VALUES ( " & sqlValue & " )"

                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlStmt
                                End With

                                ' There is no Try around each nested line. The first exception
                                ' leaves this loop and reaches the group's Catch.
                                commandAccess.ExecuteNonQuery()

                            Next

                        Catch ex As Exception

                            ' Filed under the group line's TxnLineID even when a nested item line
                            ' caused the failure.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & _itemGroupLine.TxnLineID & ". " & sqlStmt & " " & ex.Message, gMyName, False)
                            ' Filed under "ItemGroupLine" with the group line's TxnLineID,
                            ' whichever statement in the Try failed.
                            NewError("ItemGroupLine", "Populating Access", ex.Message, _itemGroupLine.TxnLineID)

                        End Try

                    Next

                    ' The end marker is raised once per bill that has group lines, after every
                    ' group of that bill has been tried.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If
    End Sub

End Class
