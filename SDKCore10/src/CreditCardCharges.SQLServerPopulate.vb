Imports System.Data.SqlClient
Imports SDKCore10.Module_SDKCore

Partial Public Class CreditCardCharges

#Region "Private functions"

    ''' <summary>
    ''' Writes each charge in the list to creditcardcharge, updating when a row with its TxnID is
    ''' found and inserting otherwise. When gSupportSubTablesPopulate is True, it then rewrites the
    ''' expense, item and item-group lines in three further passes over the same list. Each row has
    ''' its own Try, so one bad row is logged through glog and NewError and the rest still go out.
    ''' An empty list writes nothing and raises no events.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _creditCardChargeList As List(Of CreditCardCharge))

        ' sql_string is shared by every insert and update in this method so that each Catch can
        ' write the statement in progress to the log.
        Dim sql_string As String = ""
        ' Shared by the charge insert and by all three line passes. Each insert clears it before
        ' use, so column names left from an earlier statement never carry into the next column
        ' list.
        Dim sql_insert_part1 As String = ""
        ' Holds the @placeholders that match sql_insert_part1 entry for entry. It is cleared at
        ' the same points, because the two halves are only useful as a pair.
        Dim sql_insert_part2 As String = ""
        ' Declared outside the loop and typed Object because ExecuteScalar returns the COUNT(*)
        ' boxed. It is assigned only when the lookup below runs. When the lookup is skipped for a
        ' charge, it keeps the result of the last lookup, or 0 if none has run in this call.
        Dim recordcount As Object = 0
        ' These line totals are passed to the child passes' progress events. They are summed in
        ' the parent loop below.
        Dim expenselineTotal As Long = 0
        ' Counts only each charge's own top-level item lines. Item lines nested inside group lines
        ' are never added here. The nested insert loop raises no ChildRecordEvent for them, so
        ' they do not appear in item-line progress.
        Dim itemlineTotal As Long = 0
        ' Sets the scale for the group pass's progress. Like the other two totals, it is complete
        ' only after the parent loop has visited every charge. All three child passes start after
        ' that loop, so each one sees the finished sum.
        Dim itemgrouplineTotal As Long = 0

        'loop through the list of creditcardcharges
        For Each detailRet In _creditCardChargeList
            ' One Try per charge: an error anywhere in a charge's lookup, conversion or write is
            ' logged, and the loop moves on to the next charge.
            Try
                ' Update status bar event
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")
                ' Cancellation is checked once per charge, before any of that charge's SQL runs,
                ' so this flag never stops a charge half-way. Exit Sub also skips all child
                ' passes, and rows already written in this call are not removed here.
                If gCancel Then
                    ' Cancel button has been clicked
                    RaiseEvent CancelEvent()
                    ' Leaving here also skips the RecordEvent for this charge and every later one.
                    ' Example: cancelling on the fourth of ten charges, with the first three
                    ' written, leaves the third charge's RecordEvent as the last progress report
                    ' of this call.
                    Exit Sub
                End If

                'check if txnID exists
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup runs when any of the three flags holds. Or evaluates all three
                    ' operands rather than stopping at the first true one. If no lookup runs
                    ' anywhere in the call, recordcount stays 0 and every charge takes the INSERT
                    ' path.
                    Dim recordCheck As String = ""
                    ' Only fixed table, column and parameter names are concatenated into SQL text
                    ' in this method. Every field value travels as a parameter.
                    recordCheck = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = @TxnID"
                    ' Every statement here runs on oConnSQL, which must already be open.
                    ' ExecuteScalar and ExecuteNonQuery do not open it themselves.
                    commandSQL = New SqlCommand(recordCheck, oConnSQL)
                    ' A Nothing TxnID is sent as an empty string. The count then matches only
                    ' stored rows whose TxnID is empty, not rows where it is NULL.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(detailRet.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' single COUNT(*) value. Example: two stored rows sharing this TxnID give 2.
                    ' The UPDATE below then rewrites both, because its WHERE matches on TxnID
                    ' alone.
                    recordcount = commandSQL.ExecuteScalar
                End If

                ' This is a late-bound comparison of the boxed count. Any count above zero, not
                ' only exactly one, takes the UPDATE path.
                If recordcount > 0 Then
                    'exists, update record
                    sql_string = "UPDATE creditcardcharge Set "
                    ' commandSQL is not declared in this method, so it is state shared beyond it.
                    ' Every statement here assigns a fresh SqlCommand to it before use, and
                    ' nothing from an earlier statement's parameters survives that.
                    commandSQL = New SqlCommand
                    With commandSQL
                        ' Parameters are added field by field as the SET list grows. Connection,
                        ' CommandType and CommandText are set only once the text is complete.
                        ' SqlClient binds parameters by name, so parameter order need not follow
                        ' SQL order, but every name must appear in both.
                        .Parameters.Clear()
                        ' TimeCreated=@TimeCreated is the only SET item written without a leading
                        ' comma. Every later item starts with ',' and they are joined in this
                        ' order. Example with TimeCreated set and every other conditional field
                        ' empty: "UPDATE creditcardcharge Set
                        ' TimeCreated=@TimeCreated,AccountRef_ListID=@AccountRef_ListID,...,RefNumber=@RefNumber,[Memo]=@FooMemo
                        ' WHERE TxnID=@TxnID".
                        If detailRet.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A value it
                            ' cannot read throws FormatException and lands in the Catch: the
                            ' charge is logged and skipped, while its child lines are still
                            ' written by the later passes.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(detailRet.TimeCreated))
                            ' With TimeCreated empty, the SET list starts with a comma instead, as
                            ' in "UPDATE creditcardcharge Set ,TimeModified=@TimeModified". The
                            ' Replace further down turns this into "UPDATE creditcardcharge Set
                            ' TimeModified=@TimeModified".
                            sql_string += "TimeCreated=@TimeCreated"
                        End If
                        ' In VB a Nothing string compares equal to "", so each <> "" check treats
                        ' a missing field like an empty one and leaves it out. TimeModified is
                        ' parsed by the same Convert.ToDateTime rules as TimeCreated.
                        If detailRet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(detailRet.TimeModified))
                            sql_string += ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is passed as the string it arrives as. AddWithValue types
                        ' it as nvarchar, and the server converts it to the column's type when the
                        ' statement runs.
                        If detailRet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", detailRet.EditSequence)
                            sql_string += ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse uses NumberStyles.Integer with the current culture.
                        ' Surrounding white space and a leading sign are accepted, but a group
                        ' separator is not. For example, " 42" gives 42, "-5" gives -5, and
                        ' "1,200" throws.
                        If detailRet.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-digit text and on values outside the
                            ' Int32 range (above 2147483647). The charge is then skipped through
                            ' the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(detailRet.TxnNumber))
                            ' The value is sent as an Int32, so AddWithValue gives this parameter
                            ' the int type rather than nvarchar.
                            sql_string += ",TxnNumber=@TxnNumber"
                        End If
                        ' AccountRef, PayeeEntityRef, CurrencyRef, RefNumber and Memo are always
                        ' in the SET list and are sent as NULL when empty, so an update clears
                        ' them. All other fields are added only when non-empty, so an empty value
                        ' leaves the stored column unchanged. Keep this split in mind when adding
                        ' a field.
                        If detailRet.AccountRef_ListID <> "" Then
                            ' Convert.DBNull is DBNull.Value. A parameter holding it sends SQL
                            ' NULL, which replaces whatever the column held before this update.
                            .Parameters.AddWithValue("@AccountRef_ListID", detailRet.AccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' This item is appended whether or not the value was empty. From here on
                        ' the SET list can never be empty, so even a charge with only a TxnID
                        ' produces a valid list of at least five items.
                        sql_string += ",AccountRef_ListID=@AccountRef_ListID"
                        If detailRet.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", detailRet.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        ' Each half of a ListID/FullName pair is judged on its own. Example: a
                        ' charge with an AccountRef_ListID but an empty AccountRef_FullName stores
                        ' the new ListID and sets the FullName column to NULL.
                        sql_string += ",AccountRef_FullName=@AccountRef_FullName"
                        If detailRet.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", detailRet.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        ' PayeeEntityRef follows the same always-written rule as AccountRef. Its
                        ' ListID and FullName are each sent as NULL on update when empty, and
                        ' neither is skipped.
                        sql_string += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If detailRet.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", detailRet.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sql_string += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        ' TxnDate is set only when present. An update carrying no TxnDate keeps
                        ' the stored date, whereas the always-written fields such as RefNumber are
                        ' cleared.
                        If detailRet.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(detailRet.TxnDate))
                            sql_string += ",TxnDate=@TxnDate"
                        End If
                        If detailRet.Amount <> "" Then
                            ' Convert.ToDecimal parses with the current culture. Under a culture
                            ' that uses ',' for decimals and '.' for grouping, "12.50" is read as
                            ' 1250. Text it cannot parse throws, and the charge goes to the Catch.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(detailRet.Amount))
                            sql_string += ",Amount=@Amount"
                        End If
                        ' CurrencyRef is in the always-written group. An empty ListID or FullName
                        ' is sent as NULL here, while on the insert path an empty one is left out
                        ' of the column list.
                        If detailRet.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", detailRet.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sql_string += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If detailRet.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", detailRet.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sql_string += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExchangeRate and AmountInHomeCurrency use the same Convert.ToDecimal
                        ' parse as Amount. That parse accepts group separators: with '.' as the
                        ' decimal mark, "1,234.50" becomes 1234.50. Text it cannot read sends the
                        ' charge to the Catch.
                        If detailRet.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(detailRet.ExchangeRate))
                            sql_string += ",ExchangeRate=@ExchangeRate"
                        End If
                        If detailRet.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(detailRet.AmountInHomeCurrency))
                            sql_string += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' An empty RefNumber becomes NULL on update. On the insert path below, an
                        ' empty RefNumber is simply omitted.
                        If detailRet.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", detailRet.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sql_string += ",RefNumber=@RefNumber"
                        If detailRet.Memo <> "" Then
                            ' The parameter is @FooMemo while the column is [Memo]. The name given
                            ' to AddWithValue and the one in the SQL text must stay identical, or
                            ' the statement fails on an undeclared variable.
                            .Parameters.AddWithValue("@FooMemo", detailRet.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Square brackets quote the column name as an identifier. The same quoting
                        ' is used for [Memo] on the insert and expense-line paths.
                        sql_string += ",[Memo]=@FooMemo"
                        If detailRet.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case and with surrounding white space. "1" or "0" throws
                            ' FormatException, and the charge goes to the Catch.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(detailRet.IsTaxIncluded))
                            sql_string += ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' SalesTaxCodeRef, unlike AccountRef, is written only when non-empty. An
                        ' update with an empty tax code therefore leaves the stored tax code
                        ' columns as they were.
                        If detailRet.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", detailRet.SalesTaxCodeRef_ListID)
                            sql_string += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If detailRet.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", detailRet.SalesTaxCodeRef_FullName)
                            sql_string += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is passed as a string without parsing, so any text that
                        ' fits the column is accepted here. Any type conversion happens on the
                        ' server.
                        If detailRet.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", detailRet.ExternalGUID)
                            sql_string += ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData is added only when non-empty, so an update that carries no
                        ' UserData leaves the stored value in place.
                        If detailRet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", detailRet.UserData)
                            sql_string += ",UserData=@UserData"
                        End If
                        ' Field values travel as parameters, so the text holds only fixed names
                        ' and this prefix can occur only at the start. When TimeCreated supplied
                        ' the first item there is no comma after "Set ", and the Replace changes
                        ' nothing.
                        sql_string = sql_string.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")

                        ' The WHERE clause is appended after the Replace, so the comma cleanup
                        ' only ever sees the SET list and cannot alter the condition.
                        If detailRet.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", detailRet.TxnID)
                            sql_string += " WHERE TxnID=@TxnID"
                        End If
                        ' CommandType.Text matches the SqlCommand default. The text is a plain
                        ' statement, not a stored procedure name.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql_string
                    End With
                    ' Each statement runs on its own as soon as it is built. If it throws,
                    ' gRowsUpdated is not raised, no RecordEvent fires, and the charge's line
                    ' counts are not added to the totals.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counts successful updates only. Together with gRowsAdded it drives the
                    ' RecordEvent progress below, so failed charges keep that sum below
                    ' gtotalRecord.
                    gRowsUpdated = gRowsUpdated + 1    ' Increment Updated record count

                Else
                    'doesn't exist, insert record
                    sql_insert_part1 = ""
                    ' Both part lists are cleared for each charge. part1 holds column names and
                    ' part2 the matching @placeholders, in the same order.
                    sql_insert_part2 = ""
                    ' The column list is built in two halves and joined into sql_string only after
                    ' every field has been checked. Until then sql_string holds just this opening.
                    sql_string = "INSERT INTO creditcardcharge ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()


                        ' TxnID is the only column appended without a leading comma, so it comes
                        ' first. Every later column and placeholder begins with ','. The two part
                        ' lists must grow in step so that the nth column lines up with the nth
                        ' placeholder.
                        If detailRet.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", detailRet.TxnID)
                            sql_insert_part1 += "TxnID"
                            sql_insert_part2 += "@TxnID"
                        End If
                        If detailRet.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified go through the same Convert.ToDateTime
                            ' parse as on the update path. A value that fails there also fails
                            ' here, and it does so before anything is written for this charge.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(detailRet.TimeCreated))
                            sql_insert_part1 += ",TimeCreated"
                            sql_insert_part2 += ",@TimeCreated"
                        End If
                        If detailRet.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(detailRet.TimeModified))
                            sql_insert_part1 += ",TimeModified"
                            sql_insert_part2 += ",@TimeModified"
                        End If
                        If detailRet.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", detailRet.EditSequence)
                            sql_insert_part1 += ",EditSequence"
                            sql_insert_part2 += ",@EditSequence"
                        End If
                        If detailRet.TxnNumber <> "" Then
                            ' TxnNumber uses the same Integer.Parse as the update path, under the
                            ' same culture, sign and range rules.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(detailRet.TxnNumber))
                            sql_insert_part1 += ",TxnNumber"
                            sql_insert_part2 += ",@TxnNumber"
                        End If
                        ' On insert, every field is added only when non-empty, AccountRef,
                        ' CurrencyRef, RefNumber and Memo included. The always-written group of
                        ' the update path has no counterpart here.
                        If detailRet.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", detailRet.AccountRef_ListID)
                            sql_insert_part1 += ",AccountRef_ListID"
                            sql_insert_part2 += ",@AccountRef_ListID"
                        End If
                        If detailRet.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", detailRet.AccountRef_FullName)
                            sql_insert_part1 += ",AccountRef_FullName"
                            sql_insert_part2 += ",@AccountRef_FullName"
                        End If
                        If detailRet.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", detailRet.PayeeEntityRef_ListID)
                            sql_insert_part1 += ",PayeeEntityRef_ListID"
                            sql_insert_part2 += ",@PayeeEntityRef_ListID"
                        End If
                        If detailRet.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", detailRet.PayeeEntityRef_FullName)
                            sql_insert_part1 += ",PayeeEntityRef_FullName"
                            sql_insert_part2 += ",@PayeeEntityRef_FullName"
                        End If
                        If detailRet.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(detailRet.TxnDate))
                            sql_insert_part1 += ",TxnDate"
                            sql_insert_part2 += ",@TxnDate"
                        End If
                        If detailRet.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(detailRet.Amount))
                            sql_insert_part1 += ",Amount"
                            sql_insert_part2 += ",@Amount"
                        End If
                        If detailRet.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", detailRet.CurrencyRef_ListID)
                            sql_insert_part1 += ",CurrencyRef_ListID"
                            sql_insert_part2 += ",@CurrencyRef_ListID"
                        End If
                        If detailRet.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", detailRet.CurrencyRef_FullName)
                            sql_insert_part1 += ",CurrencyRef_FullName"
                            sql_insert_part2 += ",@CurrencyRef_FullName"
                        End If
                        If detailRet.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(detailRet.ExchangeRate))
                            sql_insert_part1 += ",ExchangeRate"
                            sql_insert_part2 += ",@ExchangeRate"
                        End If
                        If detailRet.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(detailRet.AmountInHomeCurrency))
                            sql_insert_part1 += ",AmountInHomeCurrency"
                            sql_insert_part2 += ",@AmountInHomeCurrency"
                        End If
                        If detailRet.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", detailRet.RefNumber)
                            sql_insert_part1 += ",RefNumber"
                            sql_insert_part2 += ",@RefNumber"
                        End If
                        ' Memo keeps the bracketed [Memo] column and the @FooMemo name from the
                        ' update path. The placeholder added to part2 must be spelled exactly as
                        ' the name given to AddWithValue.
                        If detailRet.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", detailRet.Memo)
                            sql_insert_part1 += ",[Memo]"
                            sql_insert_part2 += ",@FooMemo"
                        End If
                        ' IsTaxIncluded is sent as a Boolean, which AddWithValue maps to the SQL
                        ' bit type.
                        If detailRet.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(detailRet.IsTaxIncluded))
                            sql_insert_part1 += ",IsTaxIncluded"
                            sql_insert_part2 += ",@IsTaxIncluded"
                        End If
                        If detailRet.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", detailRet.SalesTaxCodeRef_ListID)
                            sql_insert_part1 += ",SalesTaxCodeRef_ListID"
                            sql_insert_part2 += ",@SalesTaxCodeRef_ListID"
                        End If
                        If detailRet.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", detailRet.SalesTaxCodeRef_FullName)
                            sql_insert_part1 += ",SalesTaxCodeRef_FullName"
                            sql_insert_part2 += ",@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID and UserData are inserted as plain strings when present. An
                        ' empty one is left out of both halves together.
                        If detailRet.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", detailRet.ExternalGUID)
                            sql_insert_part1 += ",ExternalGUID"
                            sql_insert_part2 += ",@ExternalGUID"
                        End If
                        If detailRet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", detailRet.UserData)
                            sql_insert_part1 += ",UserData"
                            sql_insert_part2 += ",@UserData"
                        End If
                        ' Example: with only TxnID, TimeCreated and Amount non-empty, this yields
                        ' "INSERT INTO creditcardcharge ( TxnID,TimeCreated,Amount ) VALUES (
                        ' @TxnID,@TimeCreated,@Amount )". Columns left out take NULL or their
                        ' column default on the server.
                        sql_string += sql_insert_part1 & " ) VALUES ( " & sql_insert_part2 & " )"
                        ' Each If above adds to both halves at once, so the column count and the
                        ' placeholder count always agree. A new field must likewise add to both
                        ' halves in the same branch.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql_string
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counts successful inserts only, on the same terms as gRowsUpdated above.
                    gRowsAdded = gRowsAdded + 1  ' Increment Added record count

                End If

                'Increment Total record count
                RaiseEvent RecordEvent((gRowsAdded + gRowsUpdated), gtotalRecord)

                ' Only charges whose own write succeeded reach this point, but the child passes
                ' walk the whole list. Example: three charges with 2, 0 and 4 expense lines, the
                ' third failing its write, give expenselineTotal = 2, while the expense pass still
                ' writes 6 lines.
                expenselineTotal += detailRet.expenseLineRetList.Count
                ' Example: two charges with 2 and 3 top-level item lines, both written in this
                ' loop, give itemlineTotal = 5. The item pass later reads the same lists again.
                itemlineTotal += detailRet.itemLineRetList.Count
                ' Counts group lines only. The item lines nested in each group are not added to
                ' any of the three totals.
                itemgrouplineTotal += detailRet.itemGroupLineRetList.Count
            Catch ex As Exception
                ' The message carries the TxnID and whatever sql_string holds at the moment of
                ' failure. A conversion error leaves the statement built up to the failing field.
                ' An error in the count query leaves the previous charge's statement, or "" for
                ' the first charge.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & detailRet.TxnID & ". " & sql_string & " " & ex.Message, gMyName, False)
                ' Parent errors are filed under TableNameQB, while the child passes use the fixed
                ' names ExpenseLineRet, ItemLineRet and ItemGroupLine. After logging, the loop
                ' continues with the next charge.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, detailRet.TxnID)
            End Try
        Next detailRet

        ' Support Subtables Populate
        If gSupportSubTablesPopulate = True Then
            'loop through the list of expenseLineRet's
            For Each detailRet In _creditCardChargeList
                'expenselinRet
                If detailRet.expenseLineRetList.Count > 0 Then
                    ' Reached only for charges with at least one expense line. A charge whose list
                    ' is empty is skipped entirely, so expenselineret rows already stored for it
                    ' are neither deleted nor replaced. The cancel check comes before the delete,
                    ' so cancelling never falls between deleting a charge's lines and inserting
                    ' the new ones.
                    If gCancel Then
                        ' Cancel button has been clicked
                        RaiseEvent CancelEvent()
                        ' Returning here skips the item and item-group passes entirely. Expense
                        ' lines of earlier charges have already been rewritten.
                        Exit Sub
                    End If

                    'delete all expenseLineRet records
                    DeleteChildRecordFromDB("expenselineret", detailRet.TxnID)

                    ' ChildTableEvent is raised with the table name before a charge's lines and
                    ' with "" after them. Each charge that has expense lines therefore produces
                    ' one matching pair.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    ' StatusEvent is raised once for each charge that has expense lines, not once
                    ' per pass, so listeners may see the same text repeated.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    ' Declared inside the If, so it restarts at 0 for every charge. This pass
                    ' raises ChildRecordEvent with the Long as it is, while the item and group
                    ' passes wrap the counter in CInt.
                    Dim recordNumber2 As Long = 0

                    ' Each expense line has its own Try. A failing line is skipped, and the
                    ' remaining lines of the same charge are still inserted.
                    For Each expenseLineItem In detailRet.expenseLineRetList
                        Try
                            ' recordNumber2 restarts at 1 for every charge and is raised before
                            ' the insert, so a line that then fails still advances the count.
                            recordNumber2 += 1
                            ' Example: two charges with 2 and 3 expense lines, both written in the
                            ' parent loop, raise (1,5), (2,5), (1,5), (2,5), (3,5). The first
                            ' argument restarts per charge rather than climbing to 5.
                            RaiseEvent ChildRecordEvent(recordNumber2, expenselineTotal)

                            'always insert record
                            sql_insert_part1 = ""
                            sql_insert_part2 = ""
                            ' sql_string is reset for each line, so the Catch logs this line's
                            ' statement as far as it was built, not the previous line's.
                            sql_string = "INSERT INTO expenselineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column written without a leading comma, so
                                ' it comes first. Each line gets a fresh command, so parameter
                                ' names repeat from line to line without clashing.
                                If expenseLineItem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", expenseLineItem.TxnLineID)
                                    sql_insert_part1 += "TxnLineID"
                                    sql_insert_part2 += "@TxnLineID"
                                End If
                                ' Fields are checked independently. A line with only TxnLineID,
                                ' AccountRef_ListID and Amount set gives "INSERT INTO
                                ' expenselineret ( TxnLineID,AccountRef_ListID,Amount ) VALUES (
                                ' @TxnLineID,@AccountRef_ListID,@Amount )".
                                If expenseLineItem.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", expenseLineItem.AccountRef_ListID)
                                    sql_insert_part1 += ",AccountRef_ListID"
                                    sql_insert_part2 += ",@AccountRef_ListID"
                                End If
                                If expenseLineItem.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", expenseLineItem.AccountRef_FullName)
                                    sql_insert_part1 += ",AccountRef_FullName"
                                    sql_insert_part2 += ",@AccountRef_FullName"
                                End If
                                ' Amount is parsed with Convert.ToDecimal under the current
                                ' culture. Text it cannot read sends only this expense line to the
                                ' Catch.
                                If expenseLineItem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLineItem.Amount))
                                    sql_insert_part1 += ",Amount"
                                    sql_insert_part2 += ",@Amount"
                                End If
                                ' The expense line uses the same bracketed [Memo] column and
                                ' @FooMemo placeholder as the charge statements.
                                If expenseLineItem.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", expenseLineItem.Memo)
                                    sql_insert_part1 += ",[Memo]"
                                    sql_insert_part2 += ",@FooMemo"
                                End If
                                If expenseLineItem.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", expenseLineItem.CustomerRef_ListID)
                                    sql_insert_part1 += ",CustomerRef_ListID"
                                    sql_insert_part2 += ",@CustomerRef_ListID"
                                End If
                                If expenseLineItem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", expenseLineItem.CustomerRef_FullName)
                                    sql_insert_part1 += ",CustomerRef_FullName"
                                    sql_insert_part2 += ",@CustomerRef_FullName"
                                End If
                                If expenseLineItem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", expenseLineItem.ClassRef_ListID)
                                    sql_insert_part1 += ",ClassRef_ListID"
                                    sql_insert_part2 += ",@ClassRef_ListID"
                                End If
                                If expenseLineItem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", expenseLineItem.ClassRef_FullName)
                                    sql_insert_part1 += ",ClassRef_FullName"
                                    sql_insert_part2 += ",@ClassRef_FullName"
                                End If
                                If expenseLineItem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLineItem.SalesTaxCodeRef_ListID)
                                    sql_insert_part1 += ",SalesTaxCodeRef_ListID"
                                    sql_insert_part2 += ",@SalesTaxCodeRef_ListID"
                                End If
                                If expenseLineItem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLineItem.SalesTaxCodeRef_FullName)
                                    sql_insert_part1 += ",SalesTaxCodeRef_FullName"
                                    sql_insert_part2 += ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is sent as the text it arrives in. This code does
                                ' no mapping to a code or number.
                                If expenseLineItem.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", expenseLineItem.BillableStatus)
                                    sql_insert_part1 += ",BillableStatus"
                                    sql_insert_part2 += ",@BillableStatus"
                                End If
                                If expenseLineItem.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLineItem.SalesRepRef_ListID)
                                    sql_insert_part1 += ",SalesRepRef_ListID"
                                    sql_insert_part2 += ",@SalesRepRef_ListID"
                                End If
                                If expenseLineItem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLineItem.SalesRepRef_FullName)
                                    sql_insert_part1 += ",SalesRepRef_FullName"
                                    sql_insert_part2 += ",@SalesRepRef_FullName"
                                End If
                                ' CustomField1 to CustomField15 all follow one pattern: each is
                                ' sent as a string and left out when empty. Their column order in
                                ' the insert follows the order of these Ifs.
                                If expenseLineItem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", expenseLineItem.CustomField1)
                                    sql_insert_part1 += ",CustomField1"
                                    sql_insert_part2 += ",@CustomField1"
                                End If
                                If expenseLineItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", expenseLineItem.CustomField2)
                                    sql_insert_part1 += ",CustomField2"
                                    sql_insert_part2 += ",@CustomField2"
                                End If
                                If expenseLineItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", expenseLineItem.CustomField3)
                                    sql_insert_part1 += ",CustomField3"
                                    sql_insert_part2 += ",@CustomField3"
                                End If
                                If expenseLineItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", expenseLineItem.CustomField4)
                                    sql_insert_part1 += ",CustomField4"
                                    sql_insert_part2 += ",@CustomField4"
                                End If
                                If expenseLineItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", expenseLineItem.CustomField5)
                                    sql_insert_part1 += ",CustomField5"
                                    sql_insert_part2 += ",@CustomField5"
                                End If
                                If expenseLineItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", expenseLineItem.CustomField6)
                                    sql_insert_part1 += ",CustomField6"
                                    sql_insert_part2 += ",@CustomField6"
                                End If
                                If expenseLineItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", expenseLineItem.CustomField7)
                                    sql_insert_part1 += ",CustomField7"
                                    sql_insert_part2 += ",@CustomField7"
                                End If
                                If expenseLineItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", expenseLineItem.CustomField8)
                                    sql_insert_part1 += ",CustomField8"
                                    sql_insert_part2 += ",@CustomField8"
                                End If
                                If expenseLineItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", expenseLineItem.CustomField9)
                                    sql_insert_part1 += ",CustomField9"
                                    sql_insert_part2 += ",@CustomField9"
                                End If
                                If expenseLineItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", expenseLineItem.CustomField10)
                                    sql_insert_part1 += ",CustomField10"
                                    sql_insert_part2 += ",@CustomField10"
                                End If
                                If expenseLineItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", expenseLineItem.CustomField11)
                                    sql_insert_part1 += ",CustomField11"
                                    sql_insert_part2 += ",@CustomField11"
                                End If
                                If expenseLineItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", expenseLineItem.CustomField12)
                                    sql_insert_part1 += ",CustomField12"
                                    sql_insert_part2 += ",@CustomField12"
                                End If
                                If expenseLineItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", expenseLineItem.CustomField13)
                                    sql_insert_part1 += ",CustomField13"
                                    sql_insert_part2 += ",@CustomField13"
                                End If
                                If expenseLineItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", expenseLineItem.CustomField14)
                                    sql_insert_part1 += ",CustomField14"
                                    sql_insert_part2 += ",@CustomField14"
                                End If
                                If expenseLineItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", expenseLineItem.CustomField15)
                                    sql_insert_part1 += ",CustomField15"
                                    sql_insert_part2 += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is left out when empty, and the row is then stored
                                ' without it.
                                If expenseLineItem.PARENT_IDKEY <> "" Then
                                    ' The value comes from the line object itself. This pass does
                                    ' not copy it from the charge's TxnID, which it uses only for
                                    ' the delete.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", expenseLineItem.PARENT_IDKEY)
                                    sql_insert_part1 += ",PARENT_IDKEY"
                                    sql_insert_part2 += ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a line with no sequence number, and the SeqNum column
                                ' is then left out of the insert. Any other value, 0 included, is
                                ' written.
                                If Not expenseLineItem.SeqNum = -1 Then
                                    ' Sent as a string, so AddWithValue types the parameter as
                                    ' nvarchar and SQL Server converts it to the column's type on
                                    ' insert.
                                    .Parameters.AddWithValue("@SeqNum", expenseLineItem.SeqNum.ToString())
                                    sql_insert_part1 += ",SeqNum"
                                    sql_insert_part2 += ",@SeqNum"
                                End If
                                ' Joined only once every field has been checked. For example, a
                                ' line with just TxnLineID, Amount and SeqNum set gives "INSERT
                                ' INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )".
                                sql_string += sql_insert_part1 & " ) VALUES ( " & sql_insert_part2 & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql_string
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Catch ex As Exception
                            ' A failed line is logged by its TxnLineID under ExpenseLineRet and
                            ' skipped. The charge's other lines are still inserted, so after the
                            ' delete the table can hold only part of that charge's lines.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & expenseLineItem.TxnLineID & ". " & sql_string & " " & ex.Message, gMyName, False)
                            ' The error is filed under ExpenseLineRet with the line's TxnLineID
                            ' rather than the charge's TxnID. Tracing it to its charge starts from
                            ' the line.
                            NewError("ExpenseLineRet", "Populating Sql server db", ex.Message, expenseLineItem.TxnLineID)
                        End Try
                    Next expenseLineItem
                    ' Raised even when every line of the charge failed, so listeners see the table
                    ' name cleared after each charge that had lines.
                    RaiseEvent ChildTableEvent("")
                End If
            Next detailRet

            'loop through the list of itemLineRet's
            For Each detailRet In _creditCardChargeList
                'itemlineRet
                If detailRet.itemLineRetList.Count > 0 Then
                    ' Same rules as the expense pass: only charges with item lines are visited,
                    ' and cancel is checked before the delete. This pass deletes itemlineret rows
                    ' by the charge's TxnID. The item-group pass below also deletes from
                    ' itemlineret, keyed by a group line's TxnLineID, and runs after this one.
                    If gCancel Then
                        ' Cancel button has been clicked
                        RaiseEvent CancelEvent()
                        ' Cancelling here leaves expense lines rewritten for every charge that has
                        ' them. No item or group lines have been touched yet in this call.
                        Exit Sub
                    End If

                    'delete all itemLineRet records
                    DeleteChildRecordFromDB("itemlineret", detailRet.TxnID)

                    ' Tells listeners that item lines are now being written. The name is cleared
                    ' with "" once this charge's lines are done.
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    ' Restarts at 0 for each charge, as in the expense pass, so item-line progress
                    ' also restarts per charge.
                    Dim recordNumber2 As Long = 0
                    For Each itemLineItem In detailRet.itemLineRetList
                        Try
                            recordNumber2 += 1
                            ' CInt narrows the Long counter for the event. The total is
                            ' itemlineTotal, which excludes item lines nested in groups.
                            RaiseEvent ChildRecordEvent(CInt(recordNumber2), itemlineTotal)

                            'always insert record
                            sql_insert_part1 = ""
                            sql_insert_part2 = ""
                            sql_string = "INSERT INTO itemlineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' The top-level item line insert puts TxnLineID first with no
                                ' leading comma, the same layout as the expense pass.
                                If itemLineItem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemLineItem.TxnLineID)
                                    sql_insert_part1 += "TxnLineID"
                                    sql_insert_part2 += "@TxnLineID"
                                End If
                                ' ItemRef's ListID and FullName are each written only when
                                ' non-empty, so one can be stored without the other.
                                If itemLineItem.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemLineItem.ItemRef_ListID)
                                    sql_insert_part1 += ",ItemRef_ListID"
                                    sql_insert_part2 += ",@ItemRef_ListID"
                                End If
                                If itemLineItem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemLineItem.ItemRef_FullName)
                                    sql_insert_part1 += ",ItemRef_FullName"
                                    sql_insert_part2 += ",@ItemRef_FullName"
                                End If
                                If itemLineItem.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineItem.SalesRepRef_ListID)
                                    sql_insert_part1 += ",SalesRepRef_ListID"
                                    sql_insert_part2 += ",@SalesRepRef_ListID"
                                End If
                                If itemLineItem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineItem.SalesRepRef_FullName)
                                    sql_insert_part1 += ",SalesRepRef_FullName"
                                    sql_insert_part2 += ",@SalesRepRef_FullName"
                                End If
                                If itemLineItem.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineItem.InvSiteRef_ListID)
                                    sql_insert_part1 += ",InvSiteRef_ListID"
                                    sql_insert_part2 += ",@InvSiteRef_ListID"
                                End If
                                If itemLineItem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineItem.InvSiteRef_FullName)
                                    sql_insert_part1 += ",InvSiteRef_FullName"
                                    sql_insert_part2 += ",@InvSiteRef_FullName"
                                End If
                                If itemLineItem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineItem.InvSiteLocRef_ListID)
                                    sql_insert_part1 += ",InvSiteLocRef_ListID"
                                    sql_insert_part2 += ",@InvSiteLocRef_ListID"
                                End If
                                If itemLineItem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineItem.InvSiteLocRef_FullName)
                                    sql_insert_part1 += ",InvSiteLocRef_FullName"
                                    sql_insert_part2 += ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are plain strings passed through
                                ' without any parsing or checks.
                                If itemLineItem.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", itemLineItem.SerialNumber)
                                    sql_insert_part1 += ",SerialNumber"
                                    sql_insert_part2 += ",@SerialNumber"
                                End If
                                If itemLineItem.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", itemLineItem.LotNumber)
                                    sql_insert_part1 += ",LotNumber"
                                    sql_insert_part2 += ",@LotNumber"
                                End If
                                If itemLineItem.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the column must stay bracketed
                                    ' here and in the group paths. The parameter follows the same
                                    ' pattern as @FooMemo.
                                    .Parameters.AddWithValue("@FooDesc", itemLineItem.Desc)
                                    sql_insert_part1 += ",[Desc]"
                                    sql_insert_part2 += ",@FooDesc"
                                End If
                                If itemLineItem.Quantity <> "" Then
                                    ' A Quantity, Cost or Amount that cannot be parsed throws, and
                                    ' only this one line is skipped.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineItem.Quantity))
                                    sql_insert_part1 += ",Quantity"
                                    sql_insert_part2 += ",@Quantity"
                                End If
                                ' UnitOfMeasure is text. Quantity above and Cost and Amount below
                                ' are decimals parsed under the current culture.
                                If itemLineItem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemLineItem.UnitOfMeasure)
                                    sql_insert_part1 += ",UnitOfMeasure"
                                    sql_insert_part2 += ",@UnitOfMeasure"
                                End If
                                If itemLineItem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLineItem.OverrideUOMSetRef_ListID)
                                    sql_insert_part1 += ",OverrideUOMSetRef_ListID"
                                    sql_insert_part2 += ",@OverrideUOMSetRef_ListID"
                                End If
                                If itemLineItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLineItem.OverrideUOMSetRef_FullName)
                                    sql_insert_part1 += ",OverrideUOMSetRef_FullName"
                                    sql_insert_part2 += ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Example: Quantity "3", Cost "2.50" and Amount "7.50" under a
                                ' culture with '.' as the decimal mark are sent as decimals 3,
                                ' 2.50 and 7.50. Nothing here ties Amount to Quantity times Cost.
                                If itemLineItem.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineItem.Cost))
                                    sql_insert_part1 += ",Cost"
                                    sql_insert_part2 += ",@Cost"
                                End If
                                If itemLineItem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineItem.Amount))
                                    sql_insert_part1 += ",Amount"
                                    sql_insert_part2 += ",@Amount"
                                End If
                                If itemLineItem.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itemLineItem.CustomerRef_ListID)
                                    sql_insert_part1 += ",CustomerRef_ListID"
                                    sql_insert_part2 += ",@CustomerRef_ListID"
                                End If
                                If itemLineItem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itemLineItem.CustomerRef_FullName)
                                    sql_insert_part1 += ",CustomerRef_FullName"
                                    sql_insert_part2 += ",@CustomerRef_FullName"
                                End If
                                If itemLineItem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", itemLineItem.ClassRef_ListID)
                                    sql_insert_part1 += ",ClassRef_ListID"
                                    sql_insert_part2 += ",@ClassRef_ListID"
                                End If
                                If itemLineItem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itemLineItem.ClassRef_FullName)
                                    sql_insert_part1 += ",ClassRef_FullName"
                                    sql_insert_part2 += ",@ClassRef_FullName"
                                End If
                                If itemLineItem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineItem.SalesTaxCodeRef_ListID)
                                    sql_insert_part1 += ",SalesTaxCodeRef_ListID"
                                    sql_insert_part2 += ",@SalesTaxCodeRef_ListID"
                                End If
                                If itemLineItem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineItem.SalesTaxCodeRef_FullName)
                                    sql_insert_part1 += ",SalesTaxCodeRef_FullName"
                                    sql_insert_part2 += ",@SalesTaxCodeRef_FullName"
                                End If
                                If itemLineItem.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", itemLineItem.BillableStatus)
                                    sql_insert_part1 += ",BillableStatus"
                                    sql_insert_part2 += ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as given. Nothing
                                ' here checks that the linked transaction or line exists.
                                If itemLineItem.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", itemLineItem.LinkedTxnID)
                                    sql_insert_part1 += ",LinkedTxnID"
                                    sql_insert_part2 += ",@LinkedTxnID"
                                End If
                                If itemLineItem.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", itemLineItem.LinkedTxnLineID)
                                    sql_insert_part1 += ",LinkedTxnLineID"
                                    sql_insert_part2 += ",@LinkedTxnLineID"
                                End If
                                ' The fifteen custom fields follow the same string-or-omit pattern
                                ' as in the expense pass.
                                If itemLineItem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itemLineItem.CustomField1)
                                    sql_insert_part1 += ",CustomField1"
                                    sql_insert_part2 += ",@CustomField1"
                                End If
                                If itemLineItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemLineItem.CustomField2)
                                    sql_insert_part1 += ",CustomField2"
                                    sql_insert_part2 += ",@CustomField2"
                                End If
                                If itemLineItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemLineItem.CustomField3)
                                    sql_insert_part1 += ",CustomField3"
                                    sql_insert_part2 += ",@CustomField3"
                                End If
                                If itemLineItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemLineItem.CustomField4)
                                    sql_insert_part1 += ",CustomField4"
                                    sql_insert_part2 += ",@CustomField4"
                                End If
                                If itemLineItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemLineItem.CustomField5)
                                    sql_insert_part1 += ",CustomField5"
                                    sql_insert_part2 += ",@CustomField5"
                                End If
                                If itemLineItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemLineItem.CustomField6)
                                    sql_insert_part1 += ",CustomField6"
                                    sql_insert_part2 += ",@CustomField6"
                                End If
                                If itemLineItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemLineItem.CustomField7)
                                    sql_insert_part1 += ",CustomField7"
                                    sql_insert_part2 += ",@CustomField7"
                                End If
                                If itemLineItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemLineItem.CustomField8)
                                    sql_insert_part1 += ",CustomField8"
                                    sql_insert_part2 += ",@CustomField8"
                                End If
                                If itemLineItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemLineItem.CustomField9)
                                    sql_insert_part1 += ",CustomField9"
                                    sql_insert_part2 += ",@CustomField9"
                                End If
                                If itemLineItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemLineItem.CustomField10)
                                    sql_insert_part1 += ",CustomField10"
                                    sql_insert_part2 += ",@CustomField10"
                                End If
                                If itemLineItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemLineItem.CustomField11)
                                    sql_insert_part1 += ",CustomField11"
                                    sql_insert_part2 += ",@CustomField11"
                                End If
                                If itemLineItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemLineItem.CustomField12)
                                    sql_insert_part1 += ",CustomField12"
                                    sql_insert_part2 += ",@CustomField12"
                                End If
                                If itemLineItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemLineItem.CustomField13)
                                    sql_insert_part1 += ",CustomField13"
                                    sql_insert_part2 += ",@CustomField13"
                                End If
                                If itemLineItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemLineItem.CustomField14)
                                    sql_insert_part1 += ",CustomField14"
                                    sql_insert_part2 += ",@CustomField14"
                                End If
                                If itemLineItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemLineItem.CustomField15)
                                    sql_insert_part1 += ",CustomField15"
                                    sql_insert_part2 += ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is taken from the item line as it stands. The
                                ' charge's TxnID is used only for the delete at the top of this
                                ' pass.
                                If itemLineItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemLineItem.PARENT_IDKEY)
                                    sql_insert_part1 += ",PARENT_IDKEY"
                                    sql_insert_part2 += ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written for top-level item lines too
                                ' whenever it is non-empty. The value is whatever the line
                                ' carries.
                                If itemLineItem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineItem.GroupPARENT_IDKEY)
                                    sql_insert_part1 += ",GroupPARENT_IDKEY"
                                    sql_insert_part2 += ",@GroupPARENT_IDKEY"
                                End If

                                ' In VB, = binds tighter than Not, so this reads as SeqNum <> -1.
                                ' The same test appears in every pass.
                                If Not itemLineItem.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemLineItem.SeqNum.ToString())
                                    sql_insert_part1 += ",SeqNum"
                                    sql_insert_part2 += ",@SeqNum"
                                End If
                                ' Joined after every field has been checked, with TxnLineID first
                                ' when present and SeqNum last when it is not -1.
                                sql_string += sql_insert_part1 & " ) VALUES ( " & sql_insert_part2 & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql_string
                            End With
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Catch ex As Exception
                            ' Logged by the item line's TxnLineID. The loop then moves on to the
                            ' next item line of the same charge.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & itemLineItem.TxnLineID & ". " & sql_string & " " & ex.Message, gMyName, False)
                            NewError("ItemLineRet", "Populating Sql server db", ex.Message, itemLineItem.TxnLineID)
                        End Try
                    Next itemLineItem
                    ' Clears the table name after this charge's item lines, matching the
                    ' ChildTableEvent raised before them.
                    RaiseEvent ChildTableEvent("")
                End If
            Next detailRet

            'loop through the list of itemGroupLineRet's
            For Each detailRet In _creditCardChargeList
                'itemGroupLineRet
                If detailRet.itemGroupLineRetList.Count > 0 Then
                    ' Same rules as the other passes. Cancelling here leaves expense and item
                    ' lines already rewritten for every charge that has them, while group lines
                    ' keep whatever they held.
                    If gCancel Then
                        ' Cancel button has been clicked
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'delete all itemGroupLineRet records
                    DeleteChildRecordFromDB("itemgrouplineret", detailRet.TxnID)

                    ' Listeners and NewError are given the name ItemGroupLine, while the SQL table
                    ' is itemgrouplineret.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' Restarts at 0 for each charge. Only group lines advance it, not the item
                    ' lines nested inside them.
                    Dim recordNumber2 As Long = 0
                    For Each itemGroupLineRet In detailRet.itemGroupLineRetList
                        Try
                            recordNumber2 += 1
                            ' Example: one charge with 3 group lines, each holding 2 nested item
                            ' lines, raises (1,3), (2,3), (3,3) and no events for the 6 nested
                            ' lines.
                            RaiseEvent ChildRecordEvent(CInt(recordNumber2), itemgrouplineTotal)

                            'always insert record
                            sql_insert_part1 = ""
                            ' Cleared for each group line. The nested loop below clears both
                            ' halves again before each of its own inserts.
                            sql_insert_part2 = ""
                            sql_string = "INSERT INTO itemgrouplineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' When set, TxnLineID is the first column here and also the key
                                ' passed to the nested itemlineret delete after this insert.
                                If itemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemGroupLineRet.TxnLineID)
                                    sql_insert_part1 += "TxnLineID"
                                    sql_insert_part2 += "@TxnLineID"
                                End If
                                If itemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLineRet.ItemRef_ListID)
                                    sql_insert_part1 += ",ItemRef_ListID"
                                    sql_insert_part2 += ",@ItemRef_ListID"
                                End If
                                If itemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLineRet.ItemRef_FullName)
                                    sql_insert_part1 += ",ItemRef_FullName"
                                    sql_insert_part2 += ",@ItemRef_FullName"
                                End If
                                ' ItemGroupRef and ItemRef above are separate column pairs, each
                                ' written only when non-empty.
                                If itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLineRet.ItemGroupRef_ListID)
                                    sql_insert_part1 += ",ItemGroupRef_ListID"
                                    sql_insert_part2 += ",@ItemGroupRef_ListID"
                                End If
                                If itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLineRet.ItemGroupRef_FullName)
                                    sql_insert_part1 += ",ItemGroupRef_FullName"
                                    sql_insert_part2 += ",@ItemGroupRef_FullName"
                                End If
                                If itemGroupLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", itemGroupLineRet.Desc)
                                    sql_insert_part1 += ",[Desc]"
                                    sql_insert_part2 += ",@FooDesc"
                                End If
                                ' Quantity is parsed as a decimal. A failure here, like one in
                                ' TotalAmount, skips this group line and all of its nested item
                                ' lines.
                                If itemGroupLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLineRet.Quantity))
                                    sql_insert_part1 += ",Quantity"
                                    sql_insert_part2 += ",@Quantity"
                                End If
                                If itemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLineRet.UnitOfMeasure)
                                    sql_insert_part1 += ",UnitOfMeasure"
                                    sql_insert_part2 += ",@UnitOfMeasure"
                                End If
                                If itemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemGroupLineRet.OverrideUOMSetRef_ListID)
                                    sql_insert_part1 += ",OverrideUOMSetRef_ListID"
                                    sql_insert_part2 += ",@OverrideUOMSetRef_ListID"
                                End If
                                If itemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemGroupLineRet.OverrideUOMSetRef_FullName)
                                    sql_insert_part1 += ",OverrideUOMSetRef_FullName"
                                    sql_insert_part2 += ",@OverrideUOMSetRef_FullName"
                                End If
                                If itemGroupLineRet.TotalAmount <> "" Then
                                    ' A TotalAmount that cannot be parsed throws here, skipping
                                    ' this group line and all of its nested item lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLineRet.TotalAmount))
                                    sql_insert_part1 += ",TotalAmount"
                                    sql_insert_part2 += ",@TotalAmount"
                                End If
                                ' The group's custom fields follow the same string-or-omit pattern
                                ' as the item and expense lines.
                                If itemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itemGroupLineRet.CustomField1)
                                    sql_insert_part1 += ",CustomField1"
                                    sql_insert_part2 += ",@CustomField1"
                                End If
                                If itemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemGroupLineRet.CustomField2)
                                    sql_insert_part1 += ",CustomField2"
                                    sql_insert_part2 += ",@CustomField2"
                                End If
                                If itemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemGroupLineRet.CustomField3)
                                    sql_insert_part1 += ",CustomField3"
                                    sql_insert_part2 += ",@CustomField3"
                                End If
                                If itemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemGroupLineRet.CustomField4)
                                    sql_insert_part1 += ",CustomField4"
                                    sql_insert_part2 += ",@CustomField4"
                                End If
                                If itemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemGroupLineRet.CustomField5)
                                    sql_insert_part1 += ",CustomField5"
                                    sql_insert_part2 += ",@CustomField5"
                                End If
                                If itemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemGroupLineRet.CustomField6)
                                    sql_insert_part1 += ",CustomField6"
                                    sql_insert_part2 += ",@CustomField6"
                                End If
                                If itemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemGroupLineRet.CustomField7)
                                    sql_insert_part1 += ",CustomField7"
                                    sql_insert_part2 += ",@CustomField7"
                                End If
                                If itemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemGroupLineRet.CustomField8)
                                    sql_insert_part1 += ",CustomField8"
                                    sql_insert_part2 += ",@CustomField8"
                                End If
                                If itemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemGroupLineRet.CustomField9)
                                    sql_insert_part1 += ",CustomField9"
                                    sql_insert_part2 += ",@CustomField9"
                                End If
                                If itemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemGroupLineRet.CustomField10)
                                    sql_insert_part1 += ",CustomField10"
                                    sql_insert_part2 += ",@CustomField10"
                                End If
                                If itemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemGroupLineRet.CustomField11)
                                    sql_insert_part1 += ",CustomField11"
                                    sql_insert_part2 += ",@CustomField11"
                                End If
                                If itemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemGroupLineRet.CustomField12)
                                    sql_insert_part1 += ",CustomField12"
                                    sql_insert_part2 += ",@CustomField12"
                                End If
                                If itemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemGroupLineRet.CustomField13)
                                    sql_insert_part1 += ",CustomField13"
                                    sql_insert_part2 += ",@CustomField13"
                                End If
                                If itemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemGroupLineRet.CustomField14)
                                    sql_insert_part1 += ",CustomField14"
                                    sql_insert_part2 += ",@CustomField14"
                                End If
                                If itemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemGroupLineRet.CustomField15)
                                    sql_insert_part1 += ",CustomField15"
                                    sql_insert_part2 += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY comes from the group line itself and is omitted
                                ' when empty.
                                If itemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLineRet.PARENT_IDKEY)
                                    sql_insert_part1 += ",PARENT_IDKEY"
                                    sql_insert_part2 += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out, exactly as in the other
                                ' passes.
                                If Not itemGroupLineRet.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemGroupLineRet.SeqNum.ToString())
                                    sql_insert_part1 += ",SeqNum"
                                    sql_insert_part2 += ",@SeqNum"
                                End If
                                ' Joined after all group fields have been checked. If no nested
                                ' item line fails, sql_string still holds this statement once the
                                ' nested loop finishes.
                                sql_string += sql_insert_part1 & " ) VALUES ( " & sql_insert_part2 & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql_string
                            End With
                            ' The group line is inserted first. Its nested item lines follow only
                            ' if this succeeds, because an exception here jumps straight to the
                            ' Catch and skips the delete and the nested inserts.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                            'delete all itemLineRet records
                            DeleteChildRecordFromDB("itemlineret", itemGroupLineRet.TxnLineID)
                            ' Nested item lines go to itemlineret, after the delete keyed by this
                            ' group line's TxnLineID. They share the group line's Try, so the
                            ' first nested line that fails stops the rest of this group's nested
                            ' lines, and the error is reported against the group line. A group
                            ' line with an empty list still has the delete called and gets no item
                            ' lines back.
                            For Each itemLineItem In itemGroupLineRet.itemLineRetList
                                'always insert record
                                sql_insert_part1 = ""
                                ' The nested loop reuses the same two halves and sql_string as the
                                ' group statement. After the first nested line, the group's
                                ' statement text is gone from all three.
                                sql_insert_part2 = ""
                                sql_string = "INSERT INTO itemlineret ( "
                                ' Each nested line gets a new command. The group's command has
                                ' already run and been disposed above.
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()

                                    ' Nested item lines use exactly the same columns, in the same
                                    ' order, as top-level item lines. A change to itemlineret
                                    ' needs both blocks updated to keep them in step.
                                    If itemLineItem.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itemLineItem.TxnLineID)
                                        sql_insert_part1 += "TxnLineID"
                                        sql_insert_part2 += "@TxnLineID"
                                    End If
                                    If itemLineItem.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLineItem.ItemRef_ListID)
                                        sql_insert_part1 += ",ItemRef_ListID"
                                        sql_insert_part2 += ",@ItemRef_ListID"
                                    End If
                                    If itemLineItem.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLineItem.ItemRef_FullName)
                                        sql_insert_part1 += ",ItemRef_FullName"
                                        sql_insert_part2 += ",@ItemRef_FullName"
                                    End If
                                    If itemLineItem.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineItem.SalesRepRef_ListID)
                                        sql_insert_part1 += ",SalesRepRef_ListID"
                                        sql_insert_part2 += ",@SalesRepRef_ListID"
                                    End If
                                    If itemLineItem.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineItem.SalesRepRef_FullName)
                                        sql_insert_part1 += ",SalesRepRef_FullName"
                                        sql_insert_part2 += ",@SalesRepRef_FullName"
                                    End If
                                    If itemLineItem.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineItem.InvSiteRef_ListID)
                                        sql_insert_part1 += ",InvSiteRef_ListID"
                                        sql_insert_part2 += ",@InvSiteRef_ListID"
                                    End If
                                    If itemLineItem.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineItem.InvSiteRef_FullName)
                                        sql_insert_part1 += ",InvSiteRef_FullName"
                                        sql_insert_part2 += ",@InvSiteRef_FullName"
                                    End If
                                    If itemLineItem.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineItem.InvSiteLocRef_ListID)
                                        sql_insert_part1 += ",InvSiteLocRef_ListID"
                                        sql_insert_part2 += ",@InvSiteLocRef_ListID"
                                    End If
                                    If itemLineItem.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineItem.InvSiteLocRef_FullName)
                                        sql_insert_part1 += ",InvSiteLocRef_FullName"
                                        sql_insert_part2 += ",@InvSiteLocRef_FullName"
                                    End If
                                    If itemLineItem.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLineItem.SerialNumber)
                                        sql_insert_part1 += ",SerialNumber"
                                        sql_insert_part2 += ",@SerialNumber"
                                    End If
                                    If itemLineItem.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLineItem.LotNumber)
                                        sql_insert_part1 += ",LotNumber"
                                        sql_insert_part2 += ",@LotNumber"
                                    End If
                                    ' Desc stays bracketed here as well, with the @FooDesc
                                    ' placeholder used throughout this method.
                                    If itemLineItem.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", itemLineItem.Desc)
                                        sql_insert_part1 += ",[Desc]"
                                        sql_insert_part2 += ",@FooDesc"
                                    End If
                                    If itemLineItem.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineItem.Quantity))
                                        sql_insert_part1 += ",Quantity"
                                        sql_insert_part2 += ",@Quantity"
                                    End If
                                    If itemLineItem.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLineItem.UnitOfMeasure)
                                        sql_insert_part1 += ",UnitOfMeasure"
                                        sql_insert_part2 += ",@UnitOfMeasure"
                                    End If
                                    If itemLineItem.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLineItem.OverrideUOMSetRef_ListID)
                                        sql_insert_part1 += ",OverrideUOMSetRef_ListID"
                                        sql_insert_part2 += ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If itemLineItem.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLineItem.OverrideUOMSetRef_FullName)
                                        sql_insert_part1 += ",OverrideUOMSetRef_FullName"
                                        sql_insert_part2 += ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If itemLineItem.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineItem.Cost))
                                        sql_insert_part1 += ",Cost"
                                        sql_insert_part2 += ",@Cost"
                                    End If
                                    ' An Amount that cannot be parsed ends this group's nested
                                    ' loop here. Nested lines already inserted for this group stay
                                    ' written.
                                    If itemLineItem.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineItem.Amount))
                                        sql_insert_part1 += ",Amount"
                                        sql_insert_part2 += ",@Amount"
                                    End If
                                    If itemLineItem.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLineItem.CustomerRef_ListID)
                                        sql_insert_part1 += ",CustomerRef_ListID"
                                        sql_insert_part2 += ",@CustomerRef_ListID"
                                    End If
                                    If itemLineItem.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLineItem.CustomerRef_FullName)
                                        sql_insert_part1 += ",CustomerRef_FullName"
                                        sql_insert_part2 += ",@CustomerRef_FullName"
                                    End If
                                    If itemLineItem.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLineItem.ClassRef_ListID)
                                        sql_insert_part1 += ",ClassRef_ListID"
                                        sql_insert_part2 += ",@ClassRef_ListID"
                                    End If
                                    If itemLineItem.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLineItem.ClassRef_FullName)
                                        sql_insert_part1 += ",ClassRef_FullName"
                                        sql_insert_part2 += ",@ClassRef_FullName"
                                    End If
                                    If itemLineItem.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineItem.SalesTaxCodeRef_ListID)
                                        sql_insert_part1 += ",SalesTaxCodeRef_ListID"
                                        sql_insert_part2 += ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If itemLineItem.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineItem.SalesTaxCodeRef_FullName)
                                        sql_insert_part1 += ",SalesTaxCodeRef_FullName"
                                        sql_insert_part2 += ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If itemLineItem.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLineItem.BillableStatus)
                                        sql_insert_part1 += ",BillableStatus"
                                        sql_insert_part2 += ",@BillableStatus"
                                    End If
                                    If itemLineItem.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLineItem.LinkedTxnID)
                                        sql_insert_part1 += ",LinkedTxnID"
                                        sql_insert_part2 += ",@LinkedTxnID"
                                    End If
                                    If itemLineItem.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLineItem.LinkedTxnLineID)
                                        sql_insert_part1 += ",LinkedTxnLineID"
                                        sql_insert_part2 += ",@LinkedTxnLineID"
                                    End If
                                    If itemLineItem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemLineItem.CustomField1)
                                        sql_insert_part1 += ",CustomField1"
                                        sql_insert_part2 += ",@CustomField1"
                                    End If
                                    If itemLineItem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLineItem.CustomField2)
                                        sql_insert_part1 += ",CustomField2"
                                        sql_insert_part2 += ",@CustomField2"
                                    End If
                                    If itemLineItem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLineItem.CustomField3)
                                        sql_insert_part1 += ",CustomField3"
                                        sql_insert_part2 += ",@CustomField3"
                                    End If
                                    If itemLineItem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLineItem.CustomField4)
                                        sql_insert_part1 += ",CustomField4"
                                        sql_insert_part2 += ",@CustomField4"
                                    End If
                                    If itemLineItem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLineItem.CustomField5)
                                        sql_insert_part1 += ",CustomField5"
                                        sql_insert_part2 += ",@CustomField5"
                                    End If
                                    If itemLineItem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLineItem.CustomField6)
                                        sql_insert_part1 += ",CustomField6"
                                        sql_insert_part2 += ",@CustomField6"
                                    End If
                                    If itemLineItem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemLineItem.CustomField7)
                                        sql_insert_part1 += ",CustomField7"
                                        sql_insert_part2 += ",@CustomField7"
                                    End If
                                    If itemLineItem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLineItem.CustomField8)
                                        sql_insert_part1 += ",CustomField8"
                                        sql_insert_part2 += ",@CustomField8"
                                    End If
                                    If itemLineItem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLineItem.CustomField9)
                                        sql_insert_part1 += ",CustomField9"
                                        sql_insert_part2 += ",@CustomField9"
                                    End If
                                    If itemLineItem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLineItem.CustomField10)
                                        sql_insert_part1 += ",CustomField10"
                                        sql_insert_part2 += ",@CustomField10"
                                    End If
                                    If itemLineItem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLineItem.CustomField11)
                                        sql_insert_part1 += ",CustomField11"
                                        sql_insert_part2 += ",@CustomField11"
                                    End If
                                    If itemLineItem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLineItem.CustomField12)
                                        sql_insert_part1 += ",CustomField12"
                                        sql_insert_part2 += ",@CustomField12"
                                    End If
                                    If itemLineItem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLineItem.CustomField13)
                                        sql_insert_part1 += ",CustomField13"
                                        sql_insert_part2 += ",@CustomField13"
                                    End If
                                    If itemLineItem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLineItem.CustomField14)
                                        sql_insert_part1 += ",CustomField14"
                                        sql_insert_part2 += ",@CustomField14"
                                    End If
                                    If itemLineItem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemLineItem.CustomField15)
                                        sql_insert_part1 += ",CustomField15"
                                        sql_insert_part2 += ",@CustomField15"
                                    End If
                                    If itemLineItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLineItem.PARENT_IDKEY)
                                        sql_insert_part1 += ",PARENT_IDKEY"
                                        sql_insert_part2 += ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is taken from the nested line as it
                                    ' stands. This loop does not fill it from the enclosing
                                    ' group's TxnLineID.
                                    If itemLineItem.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineItem.GroupPARENT_IDKEY)
                                        sql_insert_part1 += ",GroupPARENT_IDKEY"
                                        sql_insert_part2 += ",@GroupPARENT_IDKEY"
                                    End If

                                    ' As in the other passes, -1 leaves SeqNum out and any other
                                    ' value is sent as a string.
                                    If Not itemLineItem.SeqNum = -1 Then
                                        .Parameters.AddWithValue("@SeqNum", itemLineItem.SeqNum.ToString())
                                        sql_insert_part1 += ",SeqNum"
                                        sql_insert_part2 += ",@SeqNum"
                                    End If
                                    ' Joined the same way as the top-level item insert, so a
                                    ' nested line and a top-level line with the same fields
                                    ' produce identical SQL.
                                    sql_string += sql_insert_part1 & " ) VALUES ( " & sql_insert_part2 & " )"
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql_string
                                End With
                                ' Each nested insert runs immediately, so nested lines before a
                                ' failure stay written.
                                commandSQL.ExecuteNonQuery()
                                ' After disposing, the loop moves to the next nested line. No
                                ' per-line progress event is raised for nested lines.
                                commandSQL.Dispose()

                            Next itemLineItem
                        Catch ex As Exception
                            ' Logged under ItemGroupLine with the group's TxnLineID even when the
                            ' failure came from one of its nested item lines. In that case
                            ' sql_string holds the nested itemlineret statement rather than the
                            ' group statement, which tells the two cases apart in the log.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & itemGroupLineRet.TxnLineID & ". " & sql_string & " " & ex.Message, gMyName, False)
                            ' After logging, the loop moves on to the next group line. Nested
                            ' lines of this group that follow the failing one are not attempted.
                            NewError("ItemGroupLine", "Populating Sql server db", ex.Message, itemGroupLineRet.TxnLineID)
                        End Try
                    Next itemGroupLineRet
                    ' Clears the table name after this charge's group lines, matching the
                    ' ItemGroupLine event raised before them.
                    RaiseEvent ChildTableEvent("")
                End If
            Next detailRet
        End If
    End Sub

#End Region

End Class
