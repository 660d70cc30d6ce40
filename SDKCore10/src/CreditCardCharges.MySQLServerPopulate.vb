#If LATEBINDING Then
#Else
'Imports Interop.QBFC13

#End If

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Copies each charge in the list into creditcardcharge, then optionally rewrites its expense,
    ''' item and item-group lines. It uses the shared oConnMySQL, which must already be open. Each
    ''' charge's expenseLineRetList, itemLineRetList and itemGroupLineRetList must not be Nothing,
    ''' because the child passes read Count outside any Try. No transaction is started or rolled
    ''' back here. A cancel or a failed statement leaves every statement already run in place. An
    ''' empty list writes nothing and raises no events.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _creditCardChargeList As List(Of CreditCardCharge))
        ' Update all records
        Dim sSql As String = ""
        ' Shared by the header and child statements so that each Catch can log the SQL that was
        ' being built or run when the error occurred.
        Dim sqlInsert As String = ""
        ' sFrom and sValues collect the column names and the matching @ placeholders of whichever
        ' INSERT is being built, for the charge header and for every child line alike. Each INSERT
        ' builder clears both before it starts, so names from an earlier statement never leak into
        ' the next one.
        Dim sFrom As String = ""
        ' Only the INSERT builders use sFrom and sValues. The UPDATE path writes name=@name pairs
        ' straight into sqlInsert and leaves both strings as they were, so the INSERT branch below
        ' has to reset them itself instead of relying on an earlier step.
        Dim sValues As String = ""
        ' Declared as Object because ExecuteScalar returns Object. It is assigned only by the
        ' existence check below, and nothing else in the loop resets it between charges.
        Dim recCount As Object = 0
        ' Running totals of child lines across the charges whose header was written. They are
        ' passed as the total in ChildRecordEvent.
        Dim totExpenseLine As Long = 0
        ' totItemLine adds up only each charge's top-level itemLineRetList. Item lines nested
        ' inside item groups are written later, in the group pass, and are never added to this
        ' total or to any other counter.
        Dim totItemLine As Long = 0
        ' totItemGroupLine counts group rows, not the item lines inside them. For example, one
        ' charge with two groups that hold four nested lines each adds 2 here, not 10.
        Dim totItemGroupLine As Long = 0

        ' Loop through List until complete
        ' Add to SQL Database
        For Each creditCardCharge As CreditCardCharge In _creditCardChargeList

            ' Each charge has its own Try, so an error in one charge's existence check, conversion
            ' or write is logged and the loop moves on to the next charge. The cancel Return
            ' inside this Try still leaves the whole method, not just the current charge.
            Try

                ' Raised once for every charge, before the cancel check.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")

                ' Cancel button pressed
                If gCancel Then
                    ' This method reads gCancel but never clears it. The charge being processed
                    ' when the flag is seen is not written, and neither is any charge after it,
                    ' because the Return ends the header loop and skips all child passes.
                    RaiseEvent CancelEvent()
                    ' A cancel during the header loop returns before any child pass runs. Headers
                    ' already written stay in the database.
                    Return
                End If

                ' Check if already in database
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then  ' Check can only be made if we add a UserDataField (we need a unique field), 
                    '                                                                            OR if user decided to Append data to an empty table.
                    sSql = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = @TxnID"
                    ' Runs on the shared oConnMySQL. TxnID is passed as a parameter, so its
                    ' content is never part of the SQL text.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sSql, oConnMySQL)
                    ' AddWithValue takes the parameter type from the .NET value, so TxnID goes to
                    ' the server as a string. The same SELECT text is rebuilt with a fresh command
                    ' for every charge, and nothing is prepared or kept between iterations.
                    commandMySQL.Parameters.AddWithValue("@TxnID", creditCardCharge.TxnID)
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number of
                    ' zero or more, never an empty result. If the guard above is False for the
                    ' very first charge, recCount still holds its initial 0 and that charge takes
                    ' the INSERT path.
                    recCount = commandMySQL.ExecuteScalar
                    ' commandMySQL is not declared in this method, so it is state shared with the
                    ' rest of the class. Every statement in this method assigns a new command to
                    ' it and disposes that command once it has run.
                    commandMySQL.Dispose()
                End If

                ' COUNT(*) comes back from MySQL as a 64-bit integer boxed in an Object, so this
                ' comparison relies on late binding. A positive count sends the charge down the
                ' UPDATE path; zero sends it to INSERT.
                If recCount > 0 Then
                    '=================================== Record found ====================================================

                    sqlInsert = "UPDATE creditcardcharge Set "
                    ' The new command has no connection and no text yet. Both are attached only
                    ' after the SET list and WHERE clause are finished, so the command cannot run
                    ' with a half-built statement.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand   ' Need to create new command so params can be reset.

                    ' Do an UPDATE
                    With commandMySQL
                        ' The command was created just above, so the parameters added in this
                        ' block are the only ones it carries. None remain from the existence
                        ' check, which used a separate command object that was already disposed.
                        .Parameters.Clear()
                        ' When TimeCreated is empty, the first entry appended starts with a comma,
                        ' for example ",TimeModified=@TimeModified". The text then reads "UPDATE
                        ' creditcardcharge Set ,TimeModified=..." until the Replace after the last
                        ' field removes that stray comma.
                        If creditCardCharge.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture's date
                            ' format. Text it cannot read throws, and the Catch then skips this
                            ' charge without counting it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditCardCharge.TimeCreated))
                            ' TimeCreated is the only SET entry without a leading comma, and every
                            ' later entry adds its own. This assignment has to stay first in the
                            ' list for the commas to line up.
                            sqlInsert = sqlInsert & "TimeCreated=@TimeCreated"
                        End If

                        If creditCardCharge.TimeModified <> "" Then
                            ' TimeModified uses the same culture-dependent Convert.ToDateTime as
                            ' TimeCreated. When it is empty the column is left out of the SET
                            ' list, so an update from a source without a modified time keeps the
                            ' TimeModified already stored.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditCardCharge.TimeModified))
                            sqlInsert = sqlInsert & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is bound as text with no parsing, so the string the source
                        ' holds is sent to the server exactly as given.
                        If creditCardCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", creditCardCharge.EditSequence)
                            sqlInsert = sqlInsert & ",EditSequence=@EditSequence"
                        End If

                        ' TxnNumber is the only header field parsed as a whole number.
                        ' Integer.Parse accepts surrounding spaces and a leading sign, so " 42 "
                        ' becomes 42 and "-7" becomes -7, while "42.0" throws a FormatException
                        ' before anything is sent.
                        If creditCardCharge.TxnNumber <> "" Then
                            ' Integer.Parse throws for text that is not a whole number or is
                            ' outside the Int32 range. For example, "2147483647" parses but
                            ' "2147483648" raises an OverflowException. The Catch below logs the
                            ' charge and writes nothing for it.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(creditCardCharge.TxnNumber))
                            sqlInsert = sqlInsert & ",TxnNumber=@TxnNumber"
                        End If

                        ' The account, payee and currency references, RefNumber and Memo are
                        ' always written, and are sent as NULL when the source value is empty, so
                        ' clearing one of them at the source clears the stored column. Entries
                        ' guarded by an If alone are left out of the SET list when empty, and
                        ' those columns keep whatever is already stored. This applies to
                        ' TimeModified, EditSequence, TxnNumber, TxnDate, Amount, ExchangeRate,
                        ' AmountInHomeCurrency, IsTaxIncluded, the sales tax code, ExternalGUID
                        ' and UserData.
                        If creditCardCharge.AccountRef_ListID <> "" Then
                            ' Reference ListIDs and FullNames are bound as the raw strings from
                            ' the charge. None of them is looked up in, or checked against,
                            ' another table here.
                            .Parameters.AddWithValue("@AccountRef_ListID", creditCardCharge.AccountRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the connector sends as SQL
                            ' NULL. Binding it keeps @AccountRef_ListID defined in both branches,
                            ' so the SET entry appended just below always has a value to bind.
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' This entry is appended whatever the source holds, so the SET list can
                        ' never be empty. For example, a charge with only TxnID set produces
                        ' "UPDATE creditcardcharge Set
                        ' AccountRef_ListID=@AccountRef_ListID,AccountRef_FullName=@AccountRef_FullName,..."
                        ' once the Replace has removed the leading comma.
                        sqlInsert = sqlInsert & ",AccountRef_ListID=@AccountRef_ListID"


                        If creditCardCharge.AccountRef_FullName <> "" Then
                            ' The FullName is handled apart from the ListID, so one column can
                            ' become NULL while the other receives a value when the source
                            ' supplies only one of the pair.
                            .Parameters.AddWithValue("@AccountRef_FullName", creditCardCharge.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",AccountRef_FullName=@AccountRef_FullName"

                        If creditCardCharge.PayeeEntityRef_ListID <> "" Then
                            ' Payee references follow the account rule: an empty value is bound as
                            ' NULL, and the entry is always present in the SET list.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", creditCardCharge.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"


                        If creditCardCharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", creditCardCharge.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"


                        ' TxnDate goes through Convert.ToDateTime, so a date given without a time
                        ' part is bound as that date at midnight. Text in a format the current
                        ' culture does not read throws, and the charge goes to the Catch.
                        If creditCardCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditCardCharge.TxnDate))
                            sqlInsert = sqlInsert & ",TxnDate=@TxnDate"
                        End If

                        If creditCardCharge.Amount <> "" Then
                            ' Convert.ToDecimal uses the current culture's decimal and group
                            ' separators. Text that does not fit them throws and sends the charge
                            ' to the Catch.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(creditCardCharge.Amount))
                            sqlInsert = sqlInsert & ",Amount=@Amount"
                        End If

                        ' Currency references get the same NULL treatment as the account and payee
                        ' references, so clearing the currency at the source clears both stored
                        ' currency columns on the next update.
                        If creditCardCharge.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", creditCardCharge.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CurrencyRef_ListID=@CurrencyRef_ListID"


                        If creditCardCharge.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", creditCardCharge.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CurrencyRef_FullName=@CurrencyRef_FullName"


                        ' ExchangeRate and AmountInHomeCurrency are parsed by Convert.ToDecimal
                        ' like Amount. Under a culture that uses a period for decimals and a comma
                        ' for groups, "1,234.50" becomes 1234.50, while "1.2E3" throws because
                        ' exponent notation is not accepted.
                        If creditCardCharge.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditCardCharge.ExchangeRate))
                            sqlInsert = sqlInsert & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' Once parsed, an amount travels as a Decimal parameter. The server never
                        ' sees the original text, so the client culture's separators do not reach
                        ' the database.
                        If creditCardCharge.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(creditCardCharge.AmountInHomeCurrency))
                            sqlInsert = sqlInsert & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' RefNumber is bound as a string and never parsed, so a value such as
                        ' "0042" is sent as "0042" and not as a number.
                        If creditCardCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", creditCardCharge.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",RefNumber=@RefNumber"

                        ' Memo is bound as a parameter, so quotes or semicolons inside the memo
                        ' text are sent as data and do not become part of the statement text.
                        If creditCardCharge.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", creditCardCharge.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",Memo=@Memo"


                        If creditCardCharge.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case, with surrounding spaces allowed. Values such as "1" or
                            ' "yes" throw a FormatException.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditCardCharge.IsTaxIncluded))
                            sqlInsert = sqlInsert & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' Unlike the account, payee and currency references, the sales-tax code
                        ' references are added only when present. An update that carries no tax
                        ' code therefore keeps whatever tax code the row already holds.
                        If creditCardCharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", creditCardCharge.SalesTaxCodeRef_ListID)
                            sqlInsert = sqlInsert & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If creditCardCharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", creditCardCharge.SalesTaxCodeRef_FullName)
                            sqlInsert = sqlInsert & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is bound as plain text. It is not parsed into a Guid, so
                        ' its format is not checked here.
                        If creditCardCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", creditCardCharge.ExternalGUID)
                            sqlInsert = sqlInsert & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' UserData is the last optional SET entry. The Replace and the WHERE
                        ' clause that follow must stay after every entry, because the stray comma
                        ' only exists once the first comma-led entry has been appended.
                        If creditCardCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", creditCardCharge.UserData)
                            sqlInsert = sqlInsert & ",UserData=@UserData"
                        End If
                        ' Replace matches only the exact prefix "UPDATE creditcardcharge Set ,",
                        ' which occurs only when TimeCreated was empty. When TimeCreated was set,
                        ' the text begins "Set TimeCreated=@TimeCreated" and Replace changes
                        ' nothing. Changing the table name or the casing of "Set" above without
                        ' changing this string would leave the comma in place.
                        sqlInsert = sqlInsert.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")

                        ' The WHERE parameter is added after all SET parameters. The connector
                        ' binds parameters by name, so the order of the AddWithValue calls does
                        ' not have to match the order of the placeholders in the text.
                        If creditCardCharge.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", creditCardCharge.TxnID)
                            ' The WHERE clause limits the update to the row with the TxnID that
                            ' the COUNT query matched.
                            sqlInsert = sqlInsert & " WHERE TxnID=@TxnID"
                        End If


                        ' The connection is attached only after the text is complete; the
                        ' statement runs on the same connection as the existence check.
                        .Connection = oConnMySQL
                        ' CommandType.Text makes the connector run the string as an SQL statement
                        ' rather than treat it as the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only now, so it holds the finished statement.
                        ' sqlInsert keeps the same text, and that is what the Catch logs if the
                        ' statement fails when it runs.
                        .CommandText = sqlInsert
                    End With

                    ' Execute Update
                    commandMySQL.ExecuteNonQuery()
                    ' If ExecuteNonQuery throws, this Dispose is skipped and the Catch disposes
                    ' the command instead. gRowsUpdated is not increased for a charge whose
                    ' statement failed.
                    commandMySQL.Dispose()

                    ' The counter goes up once the statement runs. The number of rows
                    ' ExecuteNonQuery reports as affected is not checked.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    '=================================== Record not found: Do INSERT ======================================

                    ' Initialize strings
                    sFrom = ""
                    ' Both strings are cleared for every INSERT. Without this they would still
                    ' hold the column lists of the previous charge or of the last child line
                    ' written.
                    sValues = ""

                    ' sqlInsert is overwritten here, so if this charge fails, the Catch logs this
                    ' INSERT and not an UPDATE left over from an earlier charge.
                    sqlInsert = "INSERT INTO creditcardcharge ( "
                    ' Each INSERT gets a fresh command, so no parameters carry over from the
                    ' previous charge's statement.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    ' The order of the If blocks inside this With sets the order of the columns in
                    ' the statement. Which columns appear depends only on which source fields are
                    ' not empty.
                    With commandMySQL
                        ' As on the UPDATE path, the command is new, so no parameter from the
                        ' existence check or from an earlier charge is bound to it.
                        .Parameters.Clear()

                        ' TxnID is the value the existence check matches on. On a later call of
                        ' this method, the row written here is what makes that charge take the
                        ' UPDATE path.
                        If creditCardCharge.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", creditCardCharge.TxnID)
                            ' TxnID goes first without a leading comma in both the column list and
                            ' the value list; every later field adds its own comma. The Nth name
                            ' in sFrom must pair with the Nth placeholder in sValues.
                            sFrom = sFrom + "TxnID"
                            sValues = sValues + "@TxnID"
                        End If

                        If creditCardCharge.TimeCreated <> "" Then
                            ' TimeCreated, TimeModified and TxnDate are converted exactly as on
                            ' the UPDATE path. A text that fails there fails here too, and the
                            ' charge is not added.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(creditCardCharge.TimeCreated))
                            sFrom = sFrom + ",TimeCreated"
                            sValues = sValues + ",@TimeCreated"
                        End If

                        If creditCardCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(creditCardCharge.TimeModified))
                            sFrom = sFrom + ",TimeModified"
                            sValues = sValues + ",@TimeModified"
                        End If

                        ' EditSequence and TxnNumber enter the INSERT on the same terms as the
                        ' UPDATE: only when the source value is not empty.
                        If creditCardCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", creditCardCharge.EditSequence)
                            sFrom = sFrom + ",EditSequence"
                            sValues = sValues + ",@EditSequence"
                        End If

                        If creditCardCharge.TxnNumber <> "" Then
                            ' All conversions happen while the statement is built, before
                            ' ExecuteNonQuery. A TxnNumber that overflows Int32 therefore throws
                            ' before anything reaches the server, and no partial row is written
                            ' for the charge.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(creditCardCharge.TxnNumber))
                            sFrom = sFrom + ",TxnNumber"
                            sValues = sValues + ",@TxnNumber"
                        End If

                        ' Unlike the UPDATE path, an empty reference, RefNumber or Memo is left
                        ' out of the INSERT instead of being sent as NULL, so those columns take
                        ' the table's default value.
                        If creditCardCharge.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", creditCardCharge.AccountRef_ListID)
                            sFrom = sFrom + ",AccountRef_ListID"
                            sValues = sValues + ",@AccountRef_ListID"
                        End If

                        If creditCardCharge.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", creditCardCharge.AccountRef_FullName)
                            sFrom = sFrom + ",AccountRef_FullName"
                            sValues = sValues + ",@AccountRef_FullName"
                        End If

                        ' Payee references are added only when present on the INSERT path, while
                        ' the UPDATE path would send NULL for the same empty value.
                        If creditCardCharge.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", creditCardCharge.PayeeEntityRef_ListID)
                            sFrom = sFrom + ",PayeeEntityRef_ListID"
                            sValues = sValues + ",@PayeeEntityRef_ListID"
                        End If

                        If creditCardCharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", creditCardCharge.PayeeEntityRef_FullName)
                            sFrom = sFrom + ",PayeeEntityRef_FullName"
                            sValues = sValues + ",@PayeeEntityRef_FullName"
                        End If

                        ' TxnDate is bound as a DateTime value, so the server receives a date and
                        ' not the culture-formatted text.
                        If creditCardCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(creditCardCharge.TxnDate))
                            sFrom = sFrom + ",TxnDate"
                            sValues = sValues + ",@TxnDate"
                        End If

                        ' Amount is parsed the same way on both paths. "-12.50" parses with its
                        ' sign, but a currency symbol, as in "$12.50", makes Convert.ToDecimal
                        ' throw, because the number style it uses does not allow currency symbols.
                        If creditCardCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(creditCardCharge.Amount))
                            sFrom = sFrom + ",Amount"
                            sValues = sValues + ",@Amount"
                        End If

                        If creditCardCharge.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", creditCardCharge.CurrencyRef_ListID)
                            sFrom = sFrom + ",CurrencyRef_ListID"
                            sValues = sValues + ",@CurrencyRef_ListID"
                        End If

                        If creditCardCharge.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", creditCardCharge.CurrencyRef_FullName)
                            sFrom = sFrom + ",CurrencyRef_FullName"
                            sValues = sValues + ",@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate follows the same Decimal rule as Amount. An empty rate
                        ' leaves the column out rather than storing zero.
                        If creditCardCharge.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(creditCardCharge.ExchangeRate))
                            sFrom = sFrom + ",ExchangeRate"
                            sValues = sValues + ",@ExchangeRate"
                        End If

                        If creditCardCharge.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(creditCardCharge.AmountInHomeCurrency))
                            sFrom = sFrom + ",AmountInHomeCurrency"
                            sValues = sValues + ",@AmountInHomeCurrency"
                        End If

                        ' RefNumber and Memo are each added only when not empty, so an inserted
                        ' row never gets an explicit NULL for them from this code.
                        If creditCardCharge.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", creditCardCharge.RefNumber)
                            sFrom = sFrom + ",RefNumber"
                            sValues = sValues + ",@RefNumber"
                        End If

                        If creditCardCharge.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", creditCardCharge.Memo)
                            sFrom = sFrom + ",Memo"
                            sValues = sValues + ",@Memo"
                        End If

                        ' IsTaxIncluded is bound as a Boolean value, not as the source text, so
                        ' only "True" or "False" in some letter case ever reaches this parameter.
                        If creditCardCharge.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(creditCardCharge.IsTaxIncluded))
                            sFrom = sFrom + ",IsTaxIncluded"
                            sValues = sValues + ",@IsTaxIncluded"
                        End If

                        ' Sales-tax code references are treated the same on both paths: present
                        ' values are written, and empty ones are left out.
                        If creditCardCharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", creditCardCharge.SalesTaxCodeRef_ListID)
                            sFrom = sFrom + ",SalesTaxCodeRef_ListID"
                            sValues = sValues + ",@SalesTaxCodeRef_ListID"
                        End If

                        If creditCardCharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", creditCardCharge.SalesTaxCodeRef_FullName)
                            sFrom = sFrom + ",SalesTaxCodeRef_FullName"
                            sValues = sValues + ",@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is written as text when present, as on the UPDATE path.
                        If creditCardCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", creditCardCharge.ExternalGUID)
                            sFrom = sFrom + ",ExternalGUID"
                            sValues = sValues + ",@ExternalGUID"
                        End If

                        ' UserData is the last optional column, so when it is present the column
                        ' list ends with ",UserData" and the value list with ",@UserData".
                        If creditCardCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", creditCardCharge.UserData)
                            sFrom = sFrom + ",UserData"
                            sValues = sValues + ",@UserData"
                        End If

                        ' Example: a charge with only TxnID, Amount and Memo set produces "INSERT
                        ' INTO creditcardcharge ( TxnID,Amount,Memo ) VALUES (
                        ' @TxnID,@Amount,@Memo )". Column names are fixed text, and only values
                        ' travel as parameters.
                        sqlInsert = sqlInsert + sFrom + " ) VALUES ( " + sValues + " )"

                        ' The INSERT runs on the same shared connection as the existence check and
                        ' any earlier statements, and the connection is attached only after the
                        ' text is complete.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    ' Execute SQL Insert
                    commandMySQL.ExecuteNonQuery()
                    ' If ExecuteNonQuery throws, for example because the server rejects the row,
                    ' this Dispose and the counter below are skipped, and the Catch logs the
                    ' INSERT text.
                    commandMySQL.Dispose()

                    ' This method only increases gRowsAdded and gRowsUpdated. It never sets them
                    ' back to zero, so their starting values come from whatever ran before the
                    ' call.
                    gRowsAdded = gRowsAdded + 1

                End If
                ' Progress is the sum of the added and updated counters against gtotalRecord. A
                ' charge that fails never reaches this line, so it adds nothing to the reported
                ' progress.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only for charges whose header statement succeeded, because a
                ' failure jumps to Catch before this point. The child passes below still cover
                ' every charge in the list, including those whose header failed.
                totExpenseLine = totExpenseLine + creditCardCharge.expenseLineRetList.Count
                ' These Count reads run inside the charge's Try, after the header statement has
                ' run and its counter has been increased. An exception here reaches the Catch with
                ' that row already written and counted.
                totItemLine = totItemLine + creditCardCharge.itemLineRetList.Count
                ' For example, three charges with 2, 1 and 3 item groups, where the second
                ' charge's header fails, give totItemGroupLine = 5, because the failed charge
                ' never reaches these lines.
                totItemGroupLine = totItemGroupLine + creditCardCharge.itemGroupLineRetList.Count
            Catch ex As Exception
                ' sqlInsert holds the last text assigned to it. When a conversion throws while the
                ' statement is still being built, the log shows only the partly built SQL.
                ' Parameter values are not included in the log entry.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & creditCardCharge.TxnID & ". " & sqlInsert & " " & ex.Message, gMyName, False)
                ' Record the error in the database
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, creditCardCharge.TxnID)
                ' commandMySQL may still refer to a command this iteration already disposed, such
                ' as the existence-check command when the failure comes before a new command is
                ' made. Calling Dispose again on a disposed command has no further effect.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
            End Try
        Next creditCardCharge

        ' Call Child classes
        If gSupportSubTablesPopulate Then
            ' Delete & Insert method for all the child tables
            For Each creditCardCharge As CreditCardCharge In _creditCardChargeList
                '------------------------------------------------  ExpenseLineRet
                If creditCardCharge.expenseLineRetList.Count > 0 Then
                    '  Cancel button pressed
                    If gCancel Then
                        ' A cancel in a child pass leaves every header row and every child row
                        ' already written, and the passes that would have followed do not run.
                        RaiseEvent CancelEvent()
                        ' Cancel is checked only for charges that have expense lines, and always
                        ' before their delete. A cancel therefore never stops part way between
                        ' deleting a charge's lines and writing them again.
                        Return
                    End If
                    ' Delete all records from child table for this TxnID
                    DeleteChildRecordFromDB("expenselineret", creditCardCharge.TxnID)

                    ' The stored expense lines for this TxnID were deleted just above, outside the
                    ' per-line Try, so an exception from that delete leaves this method. The
                    ' delete and the inserts below are separate statements. A line that fails to
                    ' insert leaves the charge with fewer stored lines than it has in the list.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")

                    ' StatusEvent is raised once for each charge that has expense lines, so a long
                    ' list repeats the same status text many times during this pass.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    ' recCounter restarts at 1 for each charge, while totExpenseLine covers all
                    ' charges whose header was written. The reported position is therefore
                    ' relative to the current charge only.
                    Dim recCounter As Long = 0
                    ' Each expense line is written by its own INSERT on its own command. Nothing
                    ' is batched, so a charge with five lines means five separate statements.
                    For Each expenseLineRet As ExpenseLineRet In creditCardCharge.expenseLineRetList

                        ' The Try opens before the counter and the event, so an exception thrown
                        ' by a ChildRecordEvent handler is logged and recorded as a failure of
                        ' this line.
                        Try
                            ' recCounter goes up before the insert is attempted, so a line that
                            ' then fails still moves the reported position forward.
                            recCounter = recCounter + 1
                            ' For example, two charges with 3 and 2 expense lines, both headers
                            ' written, give totExpenseLine = 5. The events then read (1,5), (2,5)
                            ' and (3,5) for the first charge, followed by (1,5) and (2,5) for the
                            ' second.
                            RaiseEvent ChildRecordEvent(recCounter, totExpenseLine)

                            ' Initialize strings
                            sFrom = ""
                            sValues = ""

                            ' sqlInsert is reassigned for every line, so a log entry for a failed
                            ' line shows that line's INSERT, complete or partly built, and never
                            ' another line's.
                            sqlInsert = "INSERT INTO expenselineret ( "
                            ' A new command is created for each line. The previous line's command
                            ' was disposed after it ran, or left to the Catch if it failed.
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                If expenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID leads both lists without a comma. Every later
                                    ' field adds its own, so TxnLineID has to stay first.
                                    .Parameters.AddWithValue("@TxnLineID", expenseLineRet.TxnLineID)
                                    sFrom = sFrom + "TxnLineID"
                                    sValues = sValues + "@TxnLineID"
                                End If

                                ' Expense lines have no NULL branch. Every empty field is left out
                                ' of the INSERT, so after the delete each new row holds only the
                                ' fields the source supplied.
                                If expenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", expenseLineRet.AccountRef_ListID)
                                    sFrom = sFrom + ",AccountRef_ListID"
                                    sValues = sValues + ",@AccountRef_ListID"
                                End If

                                If expenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", expenseLineRet.AccountRef_FullName)
                                    sFrom = sFrom + ",AccountRef_FullName"
                                    sValues = sValues + ",@AccountRef_FullName"
                                End If

                                ' Amount is the only expense-line field parsed as a number.
                                ' Everything else is bound as text, apart from SeqNum, which is
                                ' bound as its string form.
                                If expenseLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLineRet.Amount))
                                    sFrom = sFrom + ",Amount"
                                    sValues = sValues + ",@Amount"
                                End If

                                If expenseLineRet.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", expenseLineRet.Memo)
                                    sFrom = sFrom + ",Memo"
                                    sValues = sValues + ",@Memo"
                                End If

                                ' Customer references on an expense line are added only when
                                ' present. An empty customer leaves both columns out of the row.
                                If expenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", expenseLineRet.CustomerRef_ListID)
                                    sFrom = sFrom + ",CustomerRef_ListID"
                                    sValues = sValues + ",@CustomerRef_ListID"
                                End If

                                If expenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", expenseLineRet.CustomerRef_FullName)
                                    sFrom = sFrom + ",CustomerRef_FullName"
                                    sValues = sValues + ",@CustomerRef_FullName"
                                End If

                                If expenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", expenseLineRet.ClassRef_ListID)
                                    sFrom = sFrom + ",ClassRef_ListID"
                                    sValues = sValues + ",@ClassRef_ListID"
                                End If

                                If expenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", expenseLineRet.ClassRef_FullName)
                                    sFrom = sFrom + ",ClassRef_FullName"
                                    sValues = sValues + ",@ClassRef_FullName"
                                End If

                                If expenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLineRet.SalesTaxCodeRef_ListID)
                                    sFrom = sFrom + ",SalesTaxCodeRef_ListID"
                                    sValues = sValues + ",@SalesTaxCodeRef_ListID"
                                End If

                                If expenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLineRet.SalesTaxCodeRef_FullName)
                                    sFrom = sFrom + ",SalesTaxCodeRef_FullName"
                                    sValues = sValues + ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is not checked against any set of values.
                                ' Whatever text the line holds is stored.
                                If expenseLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", expenseLineRet.BillableStatus)
                                    sFrom = sFrom + ",BillableStatus"
                                    sValues = sValues + ",@BillableStatus"
                                End If

                                If expenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLineRet.SalesRepRef_ListID)
                                    sFrom = sFrom + ",SalesRepRef_ListID"
                                    sValues = sValues + ",@SalesRepRef_ListID"
                                End If

                                If expenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLineRet.SalesRepRef_FullName)
                                    sFrom = sFrom + ",SalesRepRef_FullName"
                                    sValues = sValues + ",@SalesRepRef_FullName"
                                End If

                                ' CustomField1 to CustomField15 follow one pattern: each is bound
                                ' as text, and only when not empty. A new custom field needs its
                                ' own block here and in the item-line, group and nested item-line
                                ' builders.
                                If expenseLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", expenseLineRet.CustomField1)
                                    sFrom = sFrom + ",CustomField1"
                                    sValues = sValues + ",@CustomField1"
                                End If

                                If expenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", expenseLineRet.CustomField2)
                                    sFrom = sFrom + ",CustomField2"
                                    sValues = sValues + ",@CustomField2"
                                End If

                                If expenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", expenseLineRet.CustomField3)
                                    sFrom = sFrom + ",CustomField3"
                                    sValues = sValues + ",@CustomField3"
                                End If

                                If expenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", expenseLineRet.CustomField4)
                                    sFrom = sFrom + ",CustomField4"
                                    sValues = sValues + ",@CustomField4"
                                End If

                                If expenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", expenseLineRet.CustomField5)
                                    sFrom = sFrom + ",CustomField5"
                                    sValues = sValues + ",@CustomField5"
                                End If

                                If expenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", expenseLineRet.CustomField6)
                                    sFrom = sFrom + ",CustomField6"
                                    sValues = sValues + ",@CustomField6"
                                End If

                                If expenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", expenseLineRet.CustomField7)
                                    sFrom = sFrom + ",CustomField7"
                                    sValues = sValues + ",@CustomField7"
                                End If

                                If expenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", expenseLineRet.CustomField8)
                                    sFrom = sFrom + ",CustomField8"
                                    sValues = sValues + ",@CustomField8"
                                End If

                                If expenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", expenseLineRet.CustomField9)
                                    sFrom = sFrom + ",CustomField9"
                                    sValues = sValues + ",@CustomField9"
                                End If

                                ' Custom fields carry no type conversion, so none of them can
                                ' throw here. A failure for these columns can only come from the
                                ' server when the statement runs.
                                If expenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", expenseLineRet.CustomField10)
                                    sFrom = sFrom + ",CustomField10"
                                    sValues = sValues + ",@CustomField10"
                                End If

                                If expenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", expenseLineRet.CustomField11)
                                    sFrom = sFrom + ",CustomField11"
                                    sValues = sValues + ",@CustomField11"
                                End If

                                If expenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", expenseLineRet.CustomField12)
                                    sFrom = sFrom + ",CustomField12"
                                    sValues = sValues + ",@CustomField12"
                                End If

                                If expenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", expenseLineRet.CustomField13)
                                    sFrom = sFrom + ",CustomField13"
                                    sValues = sValues + ",@CustomField13"
                                End If

                                If expenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", expenseLineRet.CustomField14)
                                    sFrom = sFrom + ",CustomField14"
                                    sValues = sValues + ",@CustomField14"
                                End If

                                If expenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", expenseLineRet.CustomField15)
                                    sFrom = sFrom + ",CustomField15"
                                    sValues = sValues + ",@CustomField15"
                                End If

                                ' PARENT_IDKEY, like the other fields, is left out when empty, so
                                ' an expense line without it is inserted with no parent column
                                ' value from this code.
                                If expenseLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied as it comes in the line object.
                                    ' Nothing here fills it from the charge's TxnID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", expenseLineRet.PARENT_IDKEY)
                                    sFrom = sFrom + ",PARENT_IDKEY"
                                    sValues = sValues + ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an unset sequence number, and the column is then left
                                ' out. Any other value is sent in its string form; for example, 3
                                ' is sent as "3".
                                If expenseLineRet.SeqNum <> -1 Then
                                    ' SeqNum is bound as a string. MySQL converts a numeric string
                                    ' when the column is numeric, so a SeqNum of 3 bound as "3"
                                    ' arrives as the number 3 in that case.
                                    .Parameters.AddWithValue("@SeqNum", expenseLineRet.SeqNum.ToString)
                                    sFrom = sFrom + ",SeqNum"
                                    sValues = sValues + ",@SeqNum"
                                End If


                                ' Example: a line with only TxnLineID, Amount and SeqNum 2 gives
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )", with @SeqNum = "2".
                                sqlInsert = sqlInsert + sFrom + " ) VALUES ( " + sValues + " )"

                                ' The line's INSERT uses the same shared connection as the header
                                ' statements written earlier in this method.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlInsert
                            End With


                            ' Execute SQL Insert
                            commandMySQL.ExecuteNonQuery()
                            ' Only failures leave a trace. A successful line is neither logged nor
                            ' counted anywhere apart from the recCounter used for progress.
                            commandMySQL.Dispose()


                        Catch ex As Exception
                            ' A failing expense line is logged and recorded on its own. The
                            ' remaining lines of the same charge are still inserted.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & expenseLineRet.TxnLineID & ". " & sqlInsert & " " & ex.Message, gMyName, False)
                            ' Record the error in the database
                            NewError("ExpenseLineRet", "Populating MySQL server db", ex.Message, expenseLineRet.TxnLineID)
                        End Try
                    Next expenseLineRet

                    ' An empty name tells listeners that this charge's expense lines are finished.
                    RaiseEvent ChildTableEvent("")

                End If
            Next creditCardCharge

            '------------------------------------------------  ItemLineRet
            For Each creditCardCharge As CreditCardCharge In _creditCardChargeList
                ' This pass completes for every charge before the item-group pass starts, and both
                ' passes write to itemlineret. In all three passes, a charge whose list is empty
                ' is skipped entirely, including the delete, so child rows already stored for that
                ' TxnID are left as they are.
                If creditCardCharge.itemLineRetList.Count > 0 Then
                    '  Cancel button pressed
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Same cancel rule as the expense pass: it is checked before the delete,
                        ' and only for charges that have item lines.
                        Return
                    End If

                    ' Delete all records from child table for this TxnID
                    DeleteChildRecordFromDB("itemlineret", creditCardCharge.TxnID)

                    ' ChildTableEvent names the table before the first line is written and is
                    ' matched by ChildTableEvent("") after the last one, so listeners see one open
                    ' and close pair for each charge that has item lines.
                    RaiseEvent ChildTableEvent("ItemLineRet")

                    ' As in the expense pass, the status text is raised once for each charge with
                    ' item lines, not once for the whole pass.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    ' recCounter is declared inside the If, so every charge that has item lines
                    ' starts again at zero.
                    Dim recCounter As Long = 0
                    ' Only top-level item lines are written here. Lines inside item groups are
                    ' written by the group pass, each after its group's own row.
                    For Each itemLineRet As ItemLineRet In creditCardCharge.itemLineRetList

                        Try
                            recCounter = recCounter + 1
                            ' For example, charges with 4 and 1 top-level item lines give events
                            ' (1,5) to (4,5) and then (1,5). Nested group lines never appear in
                            ' these numbers.
                            RaiseEvent ChildRecordEvent(recCounter, totItemLine)

                            ' Initialize strings
                            sFrom = ""
                            sValues = ""

                            ' itemlineret receives rows from this pass and from the nested lines
                            ' of groups. The two builders list the same columns in the same order
                            ' and have to be kept in step.
                            sqlInsert = "INSERT INTO itemlineret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID leads both lists without a comma, the same rule as in
                                ' the expense builder.
                                If itemLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                    sFrom = sFrom + "TxnLineID"
                                    sValues = sValues + "@TxnLineID"
                                End If

                                ' The ItemRef ListID and FullName are written independently, so a
                                ' line that supplies only the name stores only the name.
                                If itemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                    sFrom = sFrom + ",ItemRef_ListID"
                                    sValues = sValues + ",@ItemRef_ListID"
                                End If

                                If itemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                    sFrom = sFrom + ",ItemRef_FullName"
                                    sValues = sValues + ",@ItemRef_FullName"
                                End If

                                If itemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                    sFrom = sFrom + ",SalesRepRef_ListID"
                                    sValues = sValues + ",@SalesRepRef_ListID"
                                End If

                                If itemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                    sFrom = sFrom + ",SalesRepRef_FullName"
                                    sValues = sValues + ",@SalesRepRef_FullName"
                                End If

                                ' Site and site-location references are bound as text when
                                ' present. None of them is resolved or checked here.
                                If itemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                    sFrom = sFrom + ",InvSiteRef_ListID"
                                    sValues = sValues + ",@InvSiteRef_ListID"
                                End If

                                If itemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                    sFrom = sFrom + ",InvSiteRef_FullName"
                                    sValues = sValues + ",@InvSiteRef_FullName"
                                End If

                                If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                    sFrom = sFrom + ",InvSiteLocRef_ListID"
                                    sValues = sValues + ",@InvSiteLocRef_ListID"
                                End If

                                If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                    sFrom = sFrom + ",InvSiteLocRef_FullName"
                                    sValues = sValues + ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are bound as text exactly as given,
                                ' so leading zeros and letters are kept.
                                If itemLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                    sFrom = sFrom + ",SerialNumber"
                                    sValues = sValues + ",@SerialNumber"
                                End If

                                If itemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                    sFrom = sFrom + ",LotNumber"
                                    sValues = sValues + ",@LotNumber"
                                End If

                                If itemLineRet.Desc <> "" Then
                                    ' The property is Desc but the column is Description. DESC is
                                    ' a reserved word in MySQL and would need quoting as a column
                                    ' name.
                                    .Parameters.AddWithValue("@Description", itemLineRet.Desc)
                                    sFrom = sFrom + ",Description"
                                    sValues = sValues + ",@Description"
                                End If

                                If itemLineRet.Quantity <> "" Then
                                    ' Quantity and Cost are parsed as Decimal with the current
                                    ' culture. Bad text throws and skips only this line.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity))
                                    sFrom = sFrom + ",Quantity"
                                    sValues = sValues + ",@Quantity"
                                End If

                                ' UnitOfMeasure is plain text. Only Quantity, Cost and Amount on
                                ' an item line go through Convert.ToDecimal.
                                If itemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                    sFrom = sFrom + ",UnitOfMeasure"
                                    sValues = sValues + ",@UnitOfMeasure"
                                End If

                                If itemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLineRet.OverrideUOMSetRef_ListID)
                                    sFrom = sFrom + ",OverrideUOMSetRef_ListID"
                                    sValues = sValues + ",@OverrideUOMSetRef_ListID"
                                End If

                                If itemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLineRet.OverrideUOMSetRef_FullName)
                                    sFrom = sFrom + ",OverrideUOMSetRef_FullName"
                                    sValues = sValues + ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Cost follows the Quantity rule: it is parsed as a Decimal with
                                ' the current culture, and a value that fails to parse skips only
                                ' this line.
                                If itemLineRet.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost))
                                    sFrom = sFrom + ",Cost"
                                    sValues = sValues + ",@Cost"
                                End If

                                ' Because group separators are accepted, a culture that uses a
                                ' comma for decimals reads "12,50" as 12.50 but reads "12.50" as
                                ' 1250, since the period is taken as a group separator.
                                If itemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount))
                                    sFrom = sFrom + ",Amount"
                                    sValues = sValues + ",@Amount"
                                End If

                                ' Customer and class references are added as pairs of independent
                                ' columns, each only when not empty.
                                If itemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                    sFrom = sFrom + ",CustomerRef_ListID"
                                    sValues = sValues + ",@CustomerRef_ListID"
                                End If

                                If itemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                    sFrom = sFrom + ",CustomerRef_FullName"
                                    sValues = sValues + ",@CustomerRef_FullName"
                                End If

                                If itemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                    sFrom = sFrom + ",ClassRef_ListID"
                                    sValues = sValues + ",@ClassRef_ListID"
                                End If

                                If itemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                    sFrom = sFrom + ",ClassRef_FullName"
                                    sValues = sValues + ",@ClassRef_FullName"
                                End If

                                If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                    sFrom = sFrom + ",SalesTaxCodeRef_ListID"
                                    sValues = sValues + ",@SalesTaxCodeRef_ListID"
                                End If

                                If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                    sFrom = sFrom + ",SalesTaxCodeRef_FullName"
                                    sValues = sValues + ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus on an item line is stored as text, as on expense
                                ' lines.
                                If itemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                    sFrom = sFrom + ",BillableStatus"
                                    sValues = sValues + ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are copied as text. This method
                                ' does not check that the linked transaction or line exists.
                                If itemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                    sFrom = sFrom + ",LinkedTxnID"
                                    sValues = sValues + ",@LinkedTxnID"
                                End If

                                If itemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                    sFrom = sFrom + ",LinkedTxnLineID"
                                    sValues = sValues + ",@LinkedTxnLineID"
                                End If

                                ' The fifteen custom fields match the expense-line set one for
                                ' one, each bound as text and left out when empty.
                                If itemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                    sFrom = sFrom + ",CustomField1"
                                    sValues = sValues + ",@CustomField1"
                                End If

                                If itemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                    sFrom = sFrom + ",CustomField2"
                                    sValues = sValues + ",@CustomField2"
                                End If

                                If itemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                    sFrom = sFrom + ",CustomField3"
                                    sValues = sValues + ",@CustomField3"
                                End If

                                If itemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                    sFrom = sFrom + ",CustomField4"
                                    sValues = sValues + ",@CustomField4"
                                End If

                                If itemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                    sFrom = sFrom + ",CustomField5"
                                    sValues = sValues + ",@CustomField5"
                                End If

                                If itemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                    sFrom = sFrom + ",CustomField6"
                                    sValues = sValues + ",@CustomField6"
                                End If

                                If itemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                    sFrom = sFrom + ",CustomField7"
                                    sValues = sValues + ",@CustomField7"
                                End If

                                If itemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                    sFrom = sFrom + ",CustomField8"
                                    sValues = sValues + ",@CustomField8"
                                End If

                                If itemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                    sFrom = sFrom + ",CustomField9"
                                    sValues = sValues + ",@CustomField9"
                                End If

                                If itemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                    sFrom = sFrom + ",CustomField10"
                                    sValues = sValues + ",@CustomField10"
                                End If

                                If itemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                    sFrom = sFrom + ",CustomField11"
                                    sValues = sValues + ",@CustomField11"
                                End If

                                If itemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                    sFrom = sFrom + ",CustomField12"
                                    sValues = sValues + ",@CustomField12"
                                End If

                                If itemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                    sFrom = sFrom + ",CustomField13"
                                    sValues = sValues + ",@CustomField13"
                                End If

                                If itemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                    sFrom = sFrom + ",CustomField14"
                                    sValues = sValues + ",@CustomField14"
                                End If

                                If itemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                    sFrom = sFrom + ",CustomField15"
                                    sValues = sValues + ",@CustomField15"
                                End If

                                ' PARENT_IDKEY on a top-level item line is copied as the line
                                ' holds it, the same as on expense lines.
                                If itemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                    sFrom = sFrom + ",PARENT_IDKEY"
                                    sValues = sValues + ",@PARENT_IDKEY"
                                End If

                                ' Only item lines carry GroupPARENT_IDKEY; expense and group lines
                                ' have no such column here.
                                If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                    sFrom = sFrom + ",GroupPARENT_IDKEY"
                                    sValues = sValues + ",@GroupPARENT_IDKEY"
                                End If

                                ' As in the expense builder, -1 leaves SeqNum out, and any other
                                ' value is bound as its string form.
                                If itemLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                    sFrom = sFrom + ",SeqNum"
                                    sValues = sValues + ",@SeqNum"
                                End If

                                ' For example, an item line with TxnLineID, Desc and a Quantity of
                                ' "2" gives "INSERT INTO itemlineret (
                                ' TxnLineID,Description,Quantity ) VALUES (
                                ' @TxnLineID,@Description,@Quantity )", with @Quantity bound as
                                ' the Decimal 2.
                                sqlInsert = sqlInsert + sFrom + " ) VALUES ( " + sValues + " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlInsert
                            End With

                            ' Execute SQL Insert
                            commandMySQL.ExecuteNonQuery()
                            ' On success the command is disposed here. On failure the Catch logs
                            ' and records the error, and the loop moves to the next line.
                            commandMySQL.Dispose()

                        Catch ex As Exception
                            ' A failing item line is logged and recorded under "ItemLineRet". The
                            ' remaining lines continue.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & itemLineRet.TxnLineID & ". " & sqlInsert & " " & ex.Message, gMyName, False)
                            ' Record the error in the database
                            NewError("ItemLineRet", "Populating MySQL server db", ex.Message, itemLineRet.TxnLineID)
                        End Try
                    Next itemLineRet

                    ' The empty name closes the item-line table for this charge. It is raised even
                    ' when every line of the charge failed.
                    RaiseEvent ChildTableEvent("")

                End If
            Next creditCardCharge

            '----------------------------    ItemGroupLine
            For Each creditCardCharge As CreditCardCharge In _creditCardChargeList
                ' This pass starts only after the item-line pass has finished for every charge, so
                ' its itemlineret deletes for group lines come after all top-level item lines have
                ' been written.
                If creditCardCharge.itemGroupLineRetList.Count > 0 Then
                    '  Cancel button pressed
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Same cancel rule for item groups. Nested item lines are not checked for
                        ' cancel once a group has started.
                        Return
                    End If

                    ' Delete all records from child table for this TxnID
                    DeleteChildRecordFromDB("itemgrouplineret", creditCardCharge.TxnID)

                    ' The event name "ItemGroupLine" differs from the table name itemgrouplineret.
                    ' Listeners receive this text, and the group Catch records errors under the
                    ' same name.
                    RaiseEvent ChildTableEvent("ItemGroupLine")

                    ' The status text is raised once for each charge with groups, matching the two
                    ' earlier passes.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' recCounter counts groups, so it stays at one value while a group's nested
                    ' item lines are written.
                    Dim recCounter As Long = 0
                    ' For each group the steps run in order: the group INSERT, then a delete on
                    ' itemlineret called with the group's TxnLineID, then the INSERTs for the
                    ' nested lines. A failure at any step ends the work for that group only.
                    For Each itemGroupLineRet As ItemGroupLineRet In creditCardCharge.itemGroupLineRetList

                        ' One Try spans the whole group, its delete and every nested line, so one
                        ' error ends all further writes for that group.
                        Try

                            recCounter = recCounter + 1
                            ' For example, charges with 2 and 1 groups give events (1,3) and (2,3)
                            ' and then (1,3), assuming both headers were written.
                            RaiseEvent ChildRecordEvent(recCounter, totItemGroupLine)

                            ' Initialize strings
                            sFrom = ""
                            sValues = ""

                            ' The group row goes to itemgrouplineret. Its nested lines are written
                            ' to itemlineret further down in this same iteration.
                            sqlInsert = "INSERT INTO itemgrouplineret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' The group's TxnLineID is also the value passed to the
                                ' itemlineret delete below, before the nested lines are written
                                ' again.
                                If itemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemGroupLineRet.TxnLineID)
                                    sFrom = sFrom + "TxnLineID"
                                    sValues = sValues + "@TxnLineID"
                                End If

                                ' A group line carries both an item reference and an item-group
                                ' reference. Each of the four columns is written only when not
                                ' empty.
                                If itemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLineRet.ItemRef_ListID)
                                    sFrom = sFrom + ",ItemRef_ListID"
                                    sValues = sValues + ",@ItemRef_ListID"
                                End If

                                If itemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLineRet.ItemRef_FullName)
                                    sFrom = sFrom + ",ItemRef_FullName"
                                    sValues = sValues + ",@ItemRef_FullName"
                                End If

                                If itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLineRet.ItemGroupRef_ListID)
                                    sFrom = sFrom + ",ItemGroupRef_ListID"
                                    sValues = sValues + ",@ItemGroupRef_ListID"
                                End If

                                If itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLineRet.ItemGroupRef_FullName)
                                    sFrom = sFrom + ",ItemGroupRef_FullName"
                                    sValues = sValues + ",@ItemGroupRef_FullName"
                                End If

                                If itemGroupLineRet.Desc <> "" Then
                                    ' Stored as Description for the same reason as in itemlineret:
                                    ' DESC is a reserved word in MySQL.
                                    .Parameters.AddWithValue("@Description", itemGroupLineRet.Desc)
                                    sFrom = sFrom + ",Description"
                                    sValues = sValues + ",@Description"
                                End If

                                ' A group's Quantity is parsed as a Decimal with the current
                                ' culture, and text that fails to parse sends the whole group to
                                ' the Catch before anything is written.
                                If itemGroupLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLineRet.Quantity))
                                    sFrom = sFrom + ",Quantity"
                                    sValues = sValues + ",@Quantity"
                                End If

                                If itemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLineRet.UnitOfMeasure)
                                    sFrom = sFrom + ",UnitOfMeasure"
                                    sValues = sValues + ",@UnitOfMeasure"
                                End If

                                If itemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemGroupLineRet.OverrideUOMSetRef_ListID)
                                    sFrom = sFrom + ",OverrideUOMSetRef_ListID"
                                    sValues = sValues + ",@OverrideUOMSetRef_ListID"
                                End If

                                If itemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemGroupLineRet.OverrideUOMSetRef_FullName)
                                    sFrom = sFrom + ",OverrideUOMSetRef_FullName"
                                    sValues = sValues + ",@OverrideUOMSetRef_FullName"
                                End If

                                If itemGroupLineRet.TotalAmount <> "" Then
                                    ' TotalAmount is converted with the current culture. Text that
                                    ' does not parse throws and skips this group and all of its
                                    ' item lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLineRet.TotalAmount))
                                    sFrom = sFrom + ",TotalAmount"
                                    sValues = sValues + ",@TotalAmount"
                                End If

                                ' The group's custom fields follow the same text-only pattern as
                                ' those on expense and item lines.
                                If itemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itemGroupLineRet.CustomField1)
                                    sFrom = sFrom + ",CustomField1"
                                    sValues = sValues + ",@CustomField1"
                                End If

                                If itemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemGroupLineRet.CustomField2)
                                    sFrom = sFrom + ",CustomField2"
                                    sValues = sValues + ",@CustomField2"
                                End If

                                If itemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemGroupLineRet.CustomField3)
                                    sFrom = sFrom + ",CustomField3"
                                    sValues = sValues + ",@CustomField3"
                                End If

                                If itemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemGroupLineRet.CustomField4)
                                    sFrom = sFrom + ",CustomField4"
                                    sValues = sValues + ",@CustomField4"
                                End If

                                If itemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemGroupLineRet.CustomField5)
                                    sFrom = sFrom + ",CustomField5"
                                    sValues = sValues + ",@CustomField5"
                                End If

                                If itemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemGroupLineRet.CustomField6)
                                    sFrom = sFrom + ",CustomField6"
                                    sValues = sValues + ",@CustomField6"
                                End If

                                If itemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemGroupLineRet.CustomField7)
                                    sFrom = sFrom + ",CustomField7"
                                    sValues = sValues + ",@CustomField7"
                                End If

                                If itemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemGroupLineRet.CustomField8)
                                    sFrom = sFrom + ",CustomField8"
                                    sValues = sValues + ",@CustomField8"
                                End If

                                If itemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemGroupLineRet.CustomField9)
                                    sFrom = sFrom + ",CustomField9"
                                    sValues = sValues + ",@CustomField9"
                                End If

                                If itemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemGroupLineRet.CustomField10)
                                    sFrom = sFrom + ",CustomField10"
                                    sValues = sValues + ",@CustomField10"
                                End If

                                If itemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemGroupLineRet.CustomField11)
                                    sFrom = sFrom + ",CustomField11"
                                    sValues = sValues + ",@CustomField11"
                                End If

                                If itemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemGroupLineRet.CustomField12)
                                    sFrom = sFrom + ",CustomField12"
                                    sValues = sValues + ",@CustomField12"
                                End If

                                If itemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemGroupLineRet.CustomField13)
                                    sFrom = sFrom + ",CustomField13"
                                    sValues = sValues + ",@CustomField13"
                                End If

                                If itemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemGroupLineRet.CustomField14)
                                    sFrom = sFrom + ",CustomField14"
                                    sValues = sValues + ",@CustomField14"
                                End If

                                If itemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemGroupLineRet.CustomField15)
                                    sFrom = sFrom + ",CustomField15"
                                    sValues = sValues + ",@CustomField15"
                                End If

                                ' The group's PARENT_IDKEY is copied as given, like on the other
                                ' child rows.
                                If itemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLineRet.PARENT_IDKEY)
                                    sFrom = sFrom + ",PARENT_IDKEY"
                                    sValues = sValues + ",@PARENT_IDKEY"
                                End If

                                ' SeqNum uses the same -1 rule as the other builders.
                                If itemGroupLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemGroupLineRet.SeqNum.ToString)
                                    sFrom = sFrom + ",SeqNum"
                                    sValues = sValues + ",@SeqNum"
                                End If

                                ' The group row is written before its item lines, so a group whose
                                ' insert fails has none of its nested lines written.
                                sqlInsert = sqlInsert + sFrom + " ) VALUES ( " + sValues + " )"

                                ' The group INSERT shares the connection with everything written
                                ' before it in this method.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlInsert
                            End With

                            ' Execute SQL Insert
                            commandMySQL.ExecuteNonQuery()
                            ' The group's command is disposed before the delete and the nested
                            ' inserts, so commandMySQL can then be replaced by the nested lines'
                            ' commands.
                            commandMySQL.Dispose()

                            ' Delete all records from child table for this TxnLineID
                            DeleteChildRecordFromDB("itemlineret", itemGroupLineRet.TxnLineID)

                            ' Item lines that belong to a group are written to itemlineret here,
                            ' inside the group's Try. The first nested line that fails stops the
                            ' remaining lines of this group, and the error is logged and recorded
                            ' under "ItemGroupLine" with the group's TxnLineID, not the line's
                            ' own. These nested lines do not advance ChildRecordEvent.
                            For Each itemLineRet As ItemLineRet In itemGroupLineRet.itemLineRetList

                                ' Initialize strings
                                sFrom = ""
                                ' The shared strings are reset for each nested line. After the
                                ' loop they hold the last nested line's lists, which is what a
                                ' later failure would log.
                                sValues = ""

                                ' Nested lines go to the same itemlineret table as the top-level
                                ' item lines written in the earlier pass.
                                sqlInsert = "INSERT INTO itemlineret ( "
                                ' Each nested line gets its own command, as in the other passes.
                                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                                With commandMySQL
                                    .Parameters.Clear()

                                    ' This nested builder repeats the top-level item-line builder
                                    ' column for column. A column added to one of them is not
                                    ' picked up by the other.
                                    If itemLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itemLineRet.TxnLineID)
                                        sFrom = sFrom + "TxnLineID"
                                        sValues = sValues + "@TxnLineID"
                                    End If

                                    If itemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLineRet.ItemRef_ListID)
                                        sFrom = sFrom + ",ItemRef_ListID"
                                        sValues = sValues + ",@ItemRef_ListID"
                                    End If

                                    If itemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLineRet.ItemRef_FullName)
                                        sFrom = sFrom + ",ItemRef_FullName"
                                        sValues = sValues + ",@ItemRef_FullName"
                                    End If

                                    If itemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineRet.SalesRepRef_ListID)
                                        sFrom = sFrom + ",SalesRepRef_ListID"
                                        sValues = sValues + ",@SalesRepRef_ListID"
                                    End If

                                    If itemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineRet.SalesRepRef_FullName)
                                        sFrom = sFrom + ",SalesRepRef_FullName"
                                        sValues = sValues + ",@SalesRepRef_FullName"
                                    End If

                                    If itemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineRet.InvSiteRef_ListID)
                                        sFrom = sFrom + ",InvSiteRef_ListID"
                                        sValues = sValues + ",@InvSiteRef_ListID"
                                    End If

                                    If itemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineRet.InvSiteRef_FullName)
                                        sFrom = sFrom + ",InvSiteRef_FullName"
                                        sValues = sValues + ",@InvSiteRef_FullName"
                                    End If

                                    If itemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineRet.InvSiteLocRef_ListID)
                                        sFrom = sFrom + ",InvSiteLocRef_ListID"
                                        sValues = sValues + ",@InvSiteLocRef_ListID"
                                    End If

                                    If itemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineRet.InvSiteLocRef_FullName)
                                        sFrom = sFrom + ",InvSiteLocRef_FullName"
                                        sValues = sValues + ",@InvSiteLocRef_FullName"
                                    End If

                                    If itemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLineRet.SerialNumber)
                                        sFrom = sFrom + ",SerialNumber"
                                        sValues = sValues + ",@SerialNumber"
                                    End If

                                    If itemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLineRet.LotNumber)
                                        sFrom = sFrom + ",LotNumber"
                                        sValues = sValues + ",@LotNumber"
                                    End If

                                    If itemLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", itemLineRet.Desc)
                                        sFrom = sFrom + ",Description"
                                        sValues = sValues + ",@Description"
                                    End If

                                    ' Quantity, Cost and Amount are parsed here with the same
                                    ' culture rules, but a failure ends the whole group instead of
                                    ' only this line.
                                    If itemLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineRet.Quantity))
                                        sFrom = sFrom + ",Quantity"
                                        sValues = sValues + ",@Quantity"
                                    End If

                                    If itemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLineRet.UnitOfMeasure)
                                        sFrom = sFrom + ",UnitOfMeasure"
                                        sValues = sValues + ",@UnitOfMeasure"
                                    End If

                                    If itemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLineRet.OverrideUOMSetRef_ListID)
                                        sFrom = sFrom + ",OverrideUOMSetRef_ListID"
                                        sValues = sValues + ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If itemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLineRet.OverrideUOMSetRef_FullName)
                                        sFrom = sFrom + ",OverrideUOMSetRef_FullName"
                                        sValues = sValues + ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If itemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineRet.Cost))
                                        sFrom = sFrom + ",Cost"
                                        sValues = sValues + ",@Cost"
                                    End If

                                    If itemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineRet.Amount))
                                        sFrom = sFrom + ",Amount"
                                        sValues = sValues + ",@Amount"
                                    End If

                                    If itemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLineRet.CustomerRef_ListID)
                                        sFrom = sFrom + ",CustomerRef_ListID"
                                        sValues = sValues + ",@CustomerRef_ListID"
                                    End If

                                    If itemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLineRet.CustomerRef_FullName)
                                        sFrom = sFrom + ",CustomerRef_FullName"
                                        sValues = sValues + ",@CustomerRef_FullName"
                                    End If

                                    If itemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLineRet.ClassRef_ListID)
                                        sFrom = sFrom + ",ClassRef_ListID"
                                        sValues = sValues + ",@ClassRef_ListID"
                                    End If

                                    If itemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLineRet.ClassRef_FullName)
                                        sFrom = sFrom + ",ClassRef_FullName"
                                        sValues = sValues + ",@ClassRef_FullName"
                                    End If

                                    If itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineRet.SalesTaxCodeRef_ListID)
                                        sFrom = sFrom + ",SalesTaxCodeRef_ListID"
                                        sValues = sValues + ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineRet.SalesTaxCodeRef_FullName)
                                        sFrom = sFrom + ",SalesTaxCodeRef_FullName"
                                        sValues = sValues + ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If itemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLineRet.BillableStatus)
                                        sFrom = sFrom + ",BillableStatus"
                                        sValues = sValues + ",@BillableStatus"
                                    End If

                                    ' Linked transaction fields are copied as text, as on
                                    ' top-level item lines.
                                    If itemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLineRet.LinkedTxnID)
                                        sFrom = sFrom + ",LinkedTxnID"
                                        sValues = sValues + ",@LinkedTxnID"
                                    End If

                                    If itemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLineRet.LinkedTxnLineID)
                                        sFrom = sFrom + ",LinkedTxnLineID"
                                        sValues = sValues + ",@LinkedTxnLineID"
                                    End If

                                    If itemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemLineRet.CustomField1)
                                        sFrom = sFrom + ",CustomField1"
                                        sValues = sValues + ",@CustomField1"
                                    End If

                                    If itemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLineRet.CustomField2)
                                        sFrom = sFrom + ",CustomField2"
                                        sValues = sValues + ",@CustomField2"
                                    End If

                                    If itemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLineRet.CustomField3)
                                        sFrom = sFrom + ",CustomField3"
                                        sValues = sValues + ",@CustomField3"
                                    End If

                                    If itemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLineRet.CustomField4)
                                        sFrom = sFrom + ",CustomField4"
                                        sValues = sValues + ",@CustomField4"
                                    End If

                                    If itemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLineRet.CustomField5)
                                        sFrom = sFrom + ",CustomField5"
                                        sValues = sValues + ",@CustomField5"
                                    End If

                                    If itemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLineRet.CustomField6)
                                        sFrom = sFrom + ",CustomField6"
                                        sValues = sValues + ",@CustomField6"
                                    End If

                                    If itemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemLineRet.CustomField7)
                                        sFrom = sFrom + ",CustomField7"
                                        sValues = sValues + ",@CustomField7"
                                    End If

                                    If itemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLineRet.CustomField8)
                                        sFrom = sFrom + ",CustomField8"
                                        sValues = sValues + ",@CustomField8"
                                    End If

                                    If itemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLineRet.CustomField9)
                                        sFrom = sFrom + ",CustomField9"
                                        sValues = sValues + ",@CustomField9"
                                    End If

                                    If itemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLineRet.CustomField10)
                                        sFrom = sFrom + ",CustomField10"
                                        sValues = sValues + ",@CustomField10"
                                    End If

                                    If itemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLineRet.CustomField11)
                                        sFrom = sFrom + ",CustomField11"
                                        sValues = sValues + ",@CustomField11"
                                    End If

                                    If itemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLineRet.CustomField12)
                                        sFrom = sFrom + ",CustomField12"
                                        sValues = sValues + ",@CustomField12"
                                    End If

                                    If itemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLineRet.CustomField13)
                                        sFrom = sFrom + ",CustomField13"
                                        sValues = sValues + ",@CustomField13"
                                    End If

                                    If itemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLineRet.CustomField14)
                                        sFrom = sFrom + ",CustomField14"
                                        sValues = sValues + ",@CustomField14"
                                    End If

                                    If itemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemLineRet.CustomField15)
                                        sFrom = sFrom + ",CustomField15"
                                        sValues = sValues + ",@CustomField15"
                                    End If

                                    If itemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLineRet.PARENT_IDKEY)
                                        sFrom = sFrom + ",PARENT_IDKEY"
                                        sValues = sValues + ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is copied from the nested line itself.
                                    ' Nothing here fills it from the group's TxnLineID.
                                    If itemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineRet.GroupPARENT_IDKEY)
                                        sFrom = sFrom + ",GroupPARENT_IDKEY"
                                        sValues = sValues + ",@GroupPARENT_IDKEY"
                                    End If

                                    ' The same -1 rule applies to nested lines.
                                    If itemLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", itemLineRet.SeqNum.ToString)
                                        sFrom = sFrom + ",SeqNum"
                                        sValues = sValues + ",@SeqNum"
                                    End If

                                    ' The finished text has the same shape as a top-level
                                    ' item-line INSERT, for example "INSERT INTO itemlineret (
                                    ' TxnLineID,Amount ) VALUES ( @TxnLineID,@Amount )".
                                    sqlInsert = sqlInsert + sFrom + " ) VALUES ( " + sValues + " )"

                                    ' Nested lines run on the shared connection, after the group's
                                    ' own row.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlInsert
                                End With

                                ' Execute SQL Insert
                                commandMySQL.ExecuteNonQuery()
                                ' A nested line that throws skips this Dispose and every later
                                ' nested line of the group, and the group's Catch handles the
                                ' error.
                                commandMySQL.Dispose()

                            Next itemLineRet

                        Catch ex As Exception
                            ' One handler covers the group row, its delete and all of its nested
                            ' item lines. sqlInsert may therefore hold a nested itemlineret
                            ' statement rather than the group's own INSERT.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & itemGroupLineRet.TxnLineID & ". " & sqlInsert & " " & ex.Message, gMyName, False)
                            ' Record the error in the database
                            NewError("ItemGroupLine", "Populating MySQL server db", ex.Message, itemGroupLineRet.TxnLineID)
                        End Try
                    Next itemGroupLineRet

                    ' This closes the group table for the charge. It runs even when some groups
                    ' failed, because each group's failure is caught inside the loop.
                    RaiseEvent ChildTableEvent("")

                End If
            Next creditCardCharge
        End If

        ' The method reaches this point after the last pass, or straight after the header loop
        ' when gSupportSubTablesPopulate is False. A cancel leaves earlier through its own Return.
        Return
    End Sub

End Class
