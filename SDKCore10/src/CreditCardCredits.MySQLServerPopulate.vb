Option Strict Off
Option Explicit On

Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports System.Runtime.CompilerServices
Imports SDKCore10.Module_Global
Imports SDKCore10.Module_SDKCore

Partial Public Class CreditCardCredits

#Region "Database Functions"
    ''' <summary>
    ''' Writes each credit in the list to the creditcardcredit table, updating the row when its
    ''' TxnID is already counted there and inserting it otherwise. When gSupportSubTablesPopulate is
    ''' set, the expense, item and item group lines are then written in later passes. Each credit is
    ''' handled inside its own Try, so a failure is logged and the loop continues with the next
    ''' credit. oConnMySQL is used as it stands: this routine never opens or closes it, so it must
    ''' already be open.
    ''' </summary>
    Private Sub MySQLServerPopulate(_CreditCardCreditList As List(Of CreditCardCredit))
        ' These strings are shared by every statement built in this routine, both header and
        ' child. Each statement clears or reassigns them before building its own text.
        Dim SQLCountStr As String = ""
        Dim SQLStr As String = ""
        Dim SQLInsertStr As String = ""
        Dim SQLInsertStrV As String = ""

        ' Declared as Object because ExecuteScalar returns Object, and the "> 0" test below is
        ' resolved at run time under Option Strict Off. It is declared outside the loop, so
        ' whenever the count query is skipped for a credit, the branch below uses the value left
        ' from an earlier credit. Before any count has been read, that value is 0.
        Dim recCount As Object = 0
        ' Running totals of child lines across the credits whose header write succeeded. The child
        ' passes pass them as the second argument of ChildRecordEvent.
        Dim expenseLineCount As Long = 0
        Dim itemLineCount As Long = 0
        Dim itemGroupLineCount As Long = 0

        ' The list must not be Nothing. The For Each runs outside every Try, so a Nothing list
        ' throws straight to the caller. An empty list writes nothing here, and the three child
        ' passes below then have nothing to visit either.
        For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
            ' The Try covers the cancel check, the count query, the building of the statement and
            ' its execution. A parse error in any field is therefore handled the same way as a
            ' server error: it is logged, and the loop moves on to the next credit.
            Try
                ' Raised for every credit before the cancel check, so a cancelled run still
                ' reports this status once.
                RaiseEvent StatusEvent("Sending to database: CreditCardCredit")
                ' Cancellation is checked once per credit, before any database work for it. Exit
                ' Sub skips the remaining credits and all three child passes. Header rows already
                ' written stay, since no transaction wraps this routine.
                If gCancel Then
                    ' The cancel is reported only through this event. A Sub has no return value,
                    ' so the caller sees a cancelled run end the same way as a finished one, apart
                    ' from this event.
                    RaiseEvent CancelEvent()
                    ' Leaving here also skips RecordEvent and the line-total updates for the
                    ' current credit. The running totals therefore cover only credits whose header
                    ' write finished before the cancel was seen.
                    Exit Sub
                End If

                ' The existence check runs only when at least one of these three flags holds. With
                ' gSupportUserDataField False, gAppendData non-empty and gTableHasRecords False,
                ' no count is read and recCount keeps its previous value.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The filter uses TxnID alone. Both the statement text and its parameter are
                    ' rebuilt for each credit, so no binding from an earlier credit is reused.
                    SQLCountStr = "SELECT COUNT(*) FROM creditcardcredit WHERE TxnID = @TxnID"
                    ' commandMySQL is replaced for each statement. Values are always bound as
                    ' parameters and never spliced into the SQL text.
                    commandMySQL = New MySqlCommand(SQLCountStr, oConnMySQL)
                    ' The name @TxnID must match the placeholder in SQLCountStr exactly, since the
                    ' connector matches parameters to placeholders by name. The same name is bound
                    ' again later on the UPDATE and INSERT commands, which are separate objects.
                    commandMySQL.Parameters.AddWithValue("@TxnID", _CreditCardCredit.TxnID)
                    ' ExecuteScalar returns the single COUNT(*) value. A count above 1 still takes
                    ' the UPDATE path, and the WHERE clause then updates every row with that
                    ' TxnID.
                    recCount = commandMySQL.ExecuteScalar
                End If
                ' Any positive count selects the UPDATE path; 0 selects INSERT.
                If recCount > 0 Then
                    ' The SET list is built one clause at a time. TimeCreated is the only clause
                    ' written without a leading comma, and every later clause adds its own. When
                    ' TimeCreated is empty, the leading comma is removed before the WHERE clause
                    ' is added.
                    SQLStr = "UPDATE creditcardcredit Set "

                    ' A new command is built for the UPDATE instead of reusing the count command.
                    ' The count query's @TxnID binding is therefore not carried over, and @TxnID
                    ' is added again at the end of this block, after the SET list.
                    commandMySQL = New MySqlCommand
                    ' The SQL text and every parameter are set inside this With block. The
                    ' connection, command type and text are attached only at its end, once the
                    ' statement is complete.
                    With commandMySQL
                        ' Each field check below adds at most one parameter, so every placeholder
                        ' name appears once in the collection.
                        .Parameters.Clear()
                        ' TimeCreated is the one field whose SET clause has no leading comma, so
                        ' whether it is present decides whether the replace step further down has
                        ' anything to strip.
                        If _CreditCardCredit.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException. The Catch below logs it, and this
                            ' credit's header row is neither updated nor inserted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_CreditCardCredit.TimeCreated))
                            ' Example: with TimeCreated set, SQLStr becomes "UPDATE
                            ' creditcardcredit Set TimeCreated=@TimeCreated", and every later
                            ' clause follows after its own comma.
                            SQLStr = SQLStr & "TimeCreated=@TimeCreated"
                        End If
                        ' An empty TimeModified leaves the column out of the SET list, so the row
                        ' keeps the modification time it already holds.
                        If _CreditCardCredit.TimeModified <> "" Then
                            ' This uses the same culture-dependent parse as TimeCreated. The
                            ' conversion runs while the statement is still being built, so a
                            ' failure here happens before anything for this credit is sent to the
                            ' server.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_CreditCardCredit.TimeModified))
                            SQLStr = SQLStr & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text with no parsing, so any non-empty value
                        ' reaches the server exactly as it was received.
                        If _CreditCardCredit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _CreditCardCredit.EditSequence)
                            SQLStr = SQLStr & ",EditSequence=@EditSequence"
                        End If
                        ' TxnNumber is the only header field converted to an integer. Every other
                        ' numeric header field goes through Convert.ToDecimal.
                        If _CreditCardCredit.TxnNumber <> "" Then
                            ' Int32.Parse throws FormatException on non-numeric text and
                            ' OverflowException above 2,147,483,647. In either case the credit is
                            ' logged and its header row is not written.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_CreditCardCredit.TxnNumber))
                            SQLStr = SQLStr & ",TxnNumber=@TxnNumber"
                        End If
                        ' AccountRef, PayeeEntityRef, CurrencyRef, RefNumber and Memo are always
                        ' in the SET list. An empty value is bound as DBNull, so a blank field at
                        ' the source clears the stored column. By contrast, the date, number,
                        ' boolean, sales tax code, ExternalGUID and UserData columns are written
                        ' only when non-empty. When empty, they keep whatever the row already
                        ' holds.
                        If _CreditCardCredit.AccountRef_ListID <> "" Then
                            ' The ListID and FullName of the account are checked separately. A
                            ' credit that carries only a FullName stores that name and sets
                            ' AccountRef_ListID to NULL in the same update.
                            .Parameters.AddWithValue("@AccountRef_ListID", _CreditCardCredit.AccountRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the connector sends as SQL
                            ' NULL, not as an empty string.
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' The clause is appended outside the If, and that is what makes this
                        ' column unconditional. Moving it inside the If would turn it into a
                        ' keep-when-empty column like TxnDate.
                        SQLStr = SQLStr & ",AccountRef_ListID=@AccountRef_ListID"
                        If _CreditCardCredit.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _CreditCardCredit.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",AccountRef_FullName=@AccountRef_FullName"
                        ' This follows the same pairing rule as AccountRef. PayeeEntityRef_ListID
                        ' and PayeeEntityRef_FullName are each set or nulled on their own, without
                        ' regard to the other.
                        If _CreditCardCredit.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _CreditCardCredit.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If _CreditCardCredit.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _CreditCardCredit.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        ' An empty TxnDate keeps the stored date. A non-empty one is parsed under
                        ' the current culture, so text in a day-and-month form can be read as a
                        ' different date under a culture with the other day/month order.
                        If _CreditCardCredit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_CreditCardCredit.TxnDate))
                            SQLStr = SQLStr & ",TxnDate=@TxnDate"
                        End If
                        ' Amount is converted to Decimal before binding, so the server receives a
                        ' numeric value rather than the raw text.
                        If _CreditCardCredit.Amount <> "" Then
                            ' Convert.ToDecimal also uses the current culture. The same text can
                            ' give a different amount, or be rejected, under a culture whose
                            ' decimal separator is a comma.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_CreditCardCredit.Amount))
                            SQLStr = SQLStr & ",Amount=@Amount"
                        End If
                        ' CurrencyRef follows the always-listed rule. An update for a credit with
                        ' no currency information sets both CurrencyRef_ListID and
                        ' CurrencyRef_FullName to NULL.
                        If _CreditCardCredit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _CreditCardCredit.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If _CreditCardCredit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _CreditCardCredit.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' An empty ExchangeRate keeps the stored rate, while an empty CurrencyRef
                        ' above clears its columns. After such an update, a row can hold a rate
                        ' with no currency reference beside it.
                        If _CreditCardCredit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_CreditCardCredit.ExchangeRate))
                            SQLStr = SQLStr & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' AmountInHomeCurrency is checked independently of Amount. Either one can
                        ' be updated while the other keeps its stored value, depending on which
                        ' text is empty.
                        If _CreditCardCredit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_CreditCardCredit.AmountInHomeCurrency))
                            SQLStr = SQLStr & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber is bound as text. When the source value is empty, the stored
                        ' column becomes NULL rather than an empty string.
                        If _CreditCardCredit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _CreditCardCredit.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",RefNumber=@RefNumber"
                        ' Memo follows the same rule as RefNumber: present text replaces the
                        ' stored memo, and empty text sets it to NULL.
                        If _CreditCardCredit.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _CreditCardCredit.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        SQLStr = SQLStr & ",Memo=@Memo"
                        ' IsTaxIncluded is listed only when present. An empty value keeps the
                        ' stored flag and also avoids the Boolean conversion, so it cannot throw.
                        If _CreditCardCredit.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding white space. A value such as "1"
                            ' throws FormatException and the credit is skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_CreditCardCredit.IsTaxIncluded))
                            SQLStr = SQLStr & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' Unlike AccountRef above, an empty sales tax code leaves this column out
                        ' of the UPDATE entirely, so the previously stored code stays in place.
                        If _CreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                            ' The ListID and FullName of the sales tax code are added
                            ' independently. One can change in an update while the other keeps its
                            ' previous value.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _CreditCardCredit.SalesTaxCodeRef_ListID)
                            SQLStr = SQLStr & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _CreditCardCredit.SalesTaxCodeRef_FullName)
                            SQLStr = SQLStr & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is bound as a plain string. This routine makes no format
                        ' check on it.
                        If _CreditCardCredit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _CreditCardCredit.ExternalGUID)
                            SQLStr = SQLStr & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData is written only when present, so a blank UserData never erases
                        ' a stored value during an update.
                        If _CreditCardCredit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _CreditCardCredit.UserData)
                            SQLStr = SQLStr & ",UserData=@UserData"
                        End If

                        ' Replace matches the exact text "Set ,", including case and the single
                        ' space. If the prefix above is changed, for example to upper-case SET,
                        ' this step stops matching. Example: with TimeCreated empty and
                        ' TimeModified set, the text is "UPDATE creditcardcredit Set
                        ' ,TimeModified=@TimeModified,..." before this line and "UPDATE
                        ' creditcardcredit Set TimeModified=@TimeModified,..." after it.
                        SQLStr = SQLStr.Replace("Set ,", "Set ")

                        ' This clause must come after every SET clause because it closes the
                        ' statement. It matches on the same TxnID the count query used, so the row
                        ' that was counted is the row that is updated.
                        If _CreditCardCredit.TxnID <> "" Then
                            ' Parameters are matched to placeholders by name, so @TxnID being
                            ' added last, after the SET parameters, has no effect on the binding.
                            .Parameters.AddWithValue("@TxnID", _CreditCardCredit.TxnID)
                            ' The leading space keeps WHERE apart from the last SET clause.
                            ' Without it, the clause would run into the previous placeholder name.
                            SQLStr = SQLStr & " WHERE TxnID=@TxnID"
                        End If

                        ' Every command in this routine runs on the same oConnMySQL, so the count
                        ' query, the header writes and all child writes share one session.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after the SET list and the WHERE clause are
                        ' both complete, so the command always carries the finished text.
                        .CommandText = SQLStr
                    End With

                    ' If this throws, the row counter below is not incremented and the child
                    ' totals further down are not added.
                    commandMySQL.ExecuteNonQuery()
                    ' Dispose is reached only after a successful execute.
                    commandMySQL.Dispose()
                    ' gRowsUpdated and gRowsAdded are never reset in this routine, so they keep
                    ' counting across calls.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    ' Cleared here because the UPDATE branch and the previous credit may have left
                    ' text in these builders. Without this, an earlier statement's columns would
                    ' carry into this INSERT.
                    SQLInsertStr = ""
                    SQLInsertStrV = ""
                    ' The column list opens with "( " and the first appended column follows
                    ' directly. The closing parenthesis and the VALUES list are added in one step
                    ' after every field check.
                    SQLStr = "INSERT INTO creditcardcredit ( "

                    ' As on the UPDATE path, a new command is created, so no parameter from the
                    ' count query is carried into the insert.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only column appended without a leading comma, and every
                        ' other field adds ",Name" and ",@Name". So the column and value lists
                        ' start correctly only when TxnID is non-empty and therefore comes first.
                        If _CreditCardCredit.TxnID <> "" Then
                            ' TxnID is bound as text. It is the key the count query searches for,
                            ' so when the count query runs for a later credit in this list with
                            ' the same TxnID, it finds this row and takes the UPDATE path.
                            .Parameters.AddWithValue("@TxnID", _CreditCardCredit.TxnID)
                            SQLInsertStr = SQLInsertStr & "TxnID"
                            SQLInsertStrV = SQLInsertStrV & "@TxnID"
                        End If
                        ' This is the same culture-dependent date parse as on the UPDATE path. A
                        ' failure here stops the insert before any text is sent, and gRowsAdded is
                        ' not increased.
                        If _CreditCardCredit.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_CreditCardCredit.TimeCreated))
                            SQLInsertStr = SQLInsertStr & ",TimeCreated"
                            SQLInsertStrV = SQLInsertStrV & ",@TimeCreated"
                        End If
                        If _CreditCardCredit.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_CreditCardCredit.TimeModified))
                            SQLInsertStr = SQLInsertStr & ",TimeModified"
                            SQLInsertStrV = SQLInsertStrV & ",@TimeModified"
                        End If
                        ' EditSequence is bound as unparsed text, as on the UPDATE path.
                        If _CreditCardCredit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _CreditCardCredit.EditSequence)
                            SQLInsertStr = SQLInsertStr & ",EditSequence"
                            SQLInsertStrV = SQLInsertStrV & ",@EditSequence"
                        End If
                        ' The same integer parse as on the UPDATE path. A TxnNumber outside the
                        ' Int32 range causes this credit's insert to fail, and the Catch logs it.
                        If _CreditCardCredit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_CreditCardCredit.TxnNumber))
                            SQLInsertStr = SQLInsertStr & ",TxnNumber"
                            SQLInsertStrV = SQLInsertStrV & ",@TxnNumber"
                        End If
                        ' The INSERT path leaves out empty reference fields instead of binding
                        ' DBNull, so MySQL fills those columns with their table default. The
                        ' UPDATE path binds DBNull for the same fields, so a new row and an
                        ' updated row can differ for the same empty input.
                        If _CreditCardCredit.AccountRef_ListID <> "" Then
                            ' The account ListID and FullName are added independently, so a new
                            ' row can receive one of them without the other.
                            .Parameters.AddWithValue("@AccountRef_ListID", _CreditCardCredit.AccountRef_ListID)
                            SQLInsertStr = SQLInsertStr & ",AccountRef_ListID"
                            SQLInsertStrV = SQLInsertStrV & ",@AccountRef_ListID"
                        End If
                        If _CreditCardCredit.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _CreditCardCredit.AccountRef_FullName)
                            SQLInsertStr = SQLInsertStr & ",AccountRef_FullName"
                            SQLInsertStrV = SQLInsertStrV & ",@AccountRef_FullName"
                        End If
                        If _CreditCardCredit.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _CreditCardCredit.PayeeEntityRef_ListID)
                            SQLInsertStr = SQLInsertStr & ",PayeeEntityRef_ListID"
                            SQLInsertStrV = SQLInsertStrV & ",@PayeeEntityRef_ListID"
                        End If
                        If _CreditCardCredit.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _CreditCardCredit.PayeeEntityRef_FullName)
                            SQLInsertStr = SQLInsertStr & ",PayeeEntityRef_FullName"
                            SQLInsertStrV = SQLInsertStrV & ",@PayeeEntityRef_FullName"
                        End If
                        ' When TxnDate is empty the column is omitted, so the table's default is
                        ' used in place of a parsed date.
                        If _CreditCardCredit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_CreditCardCredit.TxnDate))
                            SQLInsertStr = SQLInsertStr & ",TxnDate"
                            SQLInsertStrV = SQLInsertStrV & ",@TxnDate"
                        End If
                        ' Amount, ExchangeRate and AmountInHomeCurrency are each converted with
                        ' Convert.ToDecimal. If any one of them fails, the whole insert for this
                        ' credit is abandoned.
                        If _CreditCardCredit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_CreditCardCredit.Amount))
                            SQLInsertStr = SQLInsertStr & ",Amount"
                            SQLInsertStrV = SQLInsertStrV & ",@Amount"
                        End If
                        If _CreditCardCredit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _CreditCardCredit.CurrencyRef_ListID)
                            SQLInsertStr = SQLInsertStr & ",CurrencyRef_ListID"
                            SQLInsertStrV = SQLInsertStrV & ",@CurrencyRef_ListID"
                        End If
                        If _CreditCardCredit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _CreditCardCredit.CurrencyRef_FullName)
                            SQLInsertStr = SQLInsertStr & ",CurrencyRef_FullName"
                            SQLInsertStrV = SQLInsertStrV & ",@CurrencyRef_FullName"
                        End If
                        If _CreditCardCredit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_CreditCardCredit.ExchangeRate))
                            SQLInsertStr = SQLInsertStr & ",ExchangeRate"
                            SQLInsertStrV = SQLInsertStrV & ",@ExchangeRate"
                        End If
                        If _CreditCardCredit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_CreditCardCredit.AmountInHomeCurrency))
                            SQLInsertStr = SQLInsertStr & ",AmountInHomeCurrency"
                            SQLInsertStrV = SQLInsertStrV & ",@AmountInHomeCurrency"
                        End If
                        ' On this path RefNumber and Memo are left out when empty. On the UPDATE
                        ' path they are set to NULL instead.
                        If _CreditCardCredit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _CreditCardCredit.RefNumber)
                            SQLInsertStr = SQLInsertStr & ",RefNumber"
                            SQLInsertStrV = SQLInsertStrV & ",@RefNumber"
                        End If
                        If _CreditCardCredit.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _CreditCardCredit.Memo)
                            SQLInsertStr = SQLInsertStr & ",Memo"
                            SQLInsertStrV = SQLInsertStrV & ",@Memo"
                        End If
                        ' IsTaxIncluded is converted only when present, so an empty value cannot
                        ' raise FormatException on this path.
                        If _CreditCardCredit.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_CreditCardCredit.IsTaxIncluded))
                            SQLInsertStr = SQLInsertStr & ",IsTaxIncluded"
                            SQLInsertStrV = SQLInsertStrV & ",@IsTaxIncluded"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _CreditCardCredit.SalesTaxCodeRef_ListID)
                            SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_ListID"
                            SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_ListID"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _CreditCardCredit.SalesTaxCodeRef_FullName)
                            SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_FullName"
                            SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID and UserData are the last two checks. When present, they
                        ' close the column list and the value list.
                        If _CreditCardCredit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _CreditCardCredit.ExternalGUID)
                            SQLInsertStr = SQLInsertStr & ",ExternalGUID"
                            SQLInsertStrV = SQLInsertStrV & ",@ExternalGUID"
                        End If
                        If _CreditCardCredit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _CreditCardCredit.UserData)
                            SQLInsertStr = SQLInsertStr & ",UserData"
                            SQLInsertStrV = SQLInsertStrV & ",@UserData"
                        End If

                        ' Example: with only TxnID and Amount set, the text becomes "INSERT INTO
                        ' creditcardcredit ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        SQLStr = SQLStr & SQLInsertStr & " ) VALUES ( " & SQLInsertStrV & " )"

                        ' The insert runs on the same connection as the count query, so a count
                        ' query for a later credit in this list with the same TxnID runs in the
                        ' same session as this insert.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLStr
                    End With

                    ' A server error here, such as a value the column type rejects, leaves no row
                    ' behind and skips the gRowsAdded increment below.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counted only after the insert succeeds, the same rule as gRowsUpdated above.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
                ' Reports rows written so far against gtotalRecord. Credits that failed are not
                ' counted, so the first figure can finish below the second.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
                ' Reached only when the header write succeeded. Example: two such credits with 3
                ' and 2 expense lines give expenseLineCount = 5.
                expenseLineCount = expenseLineCount + _CreditCardCredit.expenseLineRetList.Count
                ' These sums are complete before any child pass starts. Each pass therefore
                ' reports against the total for all credits whose header write succeeded, not only
                ' the credits that pass visits.
                itemLineCount = itemLineCount + _CreditCardCredit.itemLineRetList.Count
                itemGroupLineCount = itemGroupLineCount + _CreditCardCredit.itemGroupLineRetList.Count
            Catch ex As Exception
                ' The log entry carries the TxnID and whatever text was last assigned to SQLStr.
                ' When the count query itself fails, that text still belongs to the previous
                ' credit's statement. The loop then moves on to the next credit, so one bad record
                ' does not stop the batch.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' gError, gMyName and False are passed to the log unchanged. Example: a failure
                ' for TxnID T1 produces "Error Populating MySQL server db. TxnID:T1. " followed by
                ' the last SQLStr, a space and the exception message.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & SQLStr & " " & ex.Message, gMyName, False)
                ' NewError records the same failure a second time, under TableNameQB and with the
                ' exception message, but without the SQL text or the TxnID.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        ' Child tables are filled in three separate passes over the whole list: expense lines,
        ' then item lines, then item group lines with their nested item lines. Every header has
        ' already been tried before the first child row is written. Every credit is visited here,
        ' including credits whose header write failed above.
        If gSupportSubTablesPopulate Then
            'ExpenseLineRet
            For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' A credit with no expense lines is skipped in this pass. DeleteChildRecordFromDB
                ' is not called for it, so any expenselineret rows already stored under its TxnID
                ' are left as they are.
                If _CreditCardCredit.expenseLineRetList.Count > 0 Then
                    ' There is one Try for each credit in this pass, so a failure in any of a
                    ' credit's expense lines ends the expense work for that credit only.
                    Try
                        ' Checked once per credit in this pass. A cancel part-way through leaves
                        ' earlier credits' expense lines replaced and later credits' lines
                        ' untouched, and the item and item group passes do not run at all.
                        If gCancel Then
                            ' The cancel event can come from the header loop or from any child
                            ' pass, so a listener may receive it at either stage of the run.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' This call comes before the first insert for this credit, so the deletion
                        ' for the credit's TxnID always precedes the inserts in this pass. If a
                        ' later insert fails, the deletion has already run.
                        DeleteChildRecordFromDB("expenselineret", _CreditCardCredit.TxnID)
                        ' ChildTableEvent names the table about to be filled. It is paired with
                        ' the empty-name ChildTableEvent raised after this credit's last line.
                        RaiseEvent ChildTableEvent("ExpenseLineRet")
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        ' Index of the line within this credit. With 3 lines the events carry 1, 2
                        ' and 3 as the first argument. CInt throws OverflowException past
                        ' Int32.MaxValue.
                        Dim expenseLineRetCount As Long = 0
                        ' Lines are inserted in list order. SeqNum, when set, is stored as
                        ' received and is not derived from this order.
                        For Each _ExpenseLineRet As ExpenseLineRet In _CreditCardCredit.expenseLineRetList
                            expenseLineRetCount = expenseLineRetCount + 1
                            ' The second argument is the total for all successful credits, while
                            ' the first restarts at 1 for each credit, so the pair is not a
                            ' running position across the pass. Example: with a total of 5, a
                            ' second credit with 2 lines raises (1,5) and then (2,5).
                            RaiseEvent ChildRecordEvent(CInt(expenseLineRetCount), CInt(expenseLineCount))

                            ' Reset for every line, since the builders still hold the previous
                            ' statement's lists.
                            SQLInsertStr = ""
                            SQLInsertStrV = ""
                            SQLStr = "INSERT INTO expenselineret ( "

                            ' Each line gets its own command, created in this iteration and
                            ' disposed once its insert succeeds.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID is the only column appended without a leading comma,
                                ' so the lists start correctly only when it is non-empty.
                                If _ExpenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text. It is the first column of the
                                    ' list whenever it is present.
                                    .Parameters.AddWithValue("@TxnLineID", _ExpenseLineRet.TxnLineID)
                                    SQLInsertStr = SQLInsertStr & "TxnLineID"
                                    SQLInsertStrV = SQLInsertStrV & "@TxnLineID"
                                End If
                                If _ExpenseLineRet.AccountRef_ListID <> "" Then
                                    ' An expense line's AccountRef is a ListID/FullName pair, and
                                    ' each half is written only when non-empty.
                                    .Parameters.AddWithValue("@AccountRef_ListID", _ExpenseLineRet.AccountRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",AccountRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@AccountRef_ListID"
                                End If
                                If _ExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", _ExpenseLineRet.AccountRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",AccountRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@AccountRef_FullName"
                                End If
                                If _ExpenseLineRet.Amount <> "" Then
                                    ' The line Amount is parsed with Convert.ToDecimal under the
                                    ' current culture. A bad value throws and ends this credit's
                                    ' expense pass at this line.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ExpenseLineRet.Amount))
                                    SQLInsertStr = SQLInsertStr & ",Amount"
                                    SQLInsertStrV = SQLInsertStrV & ",@Amount"
                                End If
                                If _ExpenseLineRet.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", _ExpenseLineRet.Memo)
                                    SQLInsertStr = SQLInsertStr & ",Memo"
                                    SQLInsertStrV = SQLInsertStrV & ",@Memo"
                                End If
                                ' CustomerRef, ClassRef, SalesTaxCodeRef and SalesRepRef are each
                                ' stored as a ListID/FullName pair, and each half is added only
                                ' when non-empty.
                                If _ExpenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _ExpenseLineRet.CustomerRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",CustomerRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomerRef_ListID"
                                End If
                                If _ExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _ExpenseLineRet.CustomerRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",CustomerRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomerRef_FullName"
                                End If
                                If _ExpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _ExpenseLineRet.ClassRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",ClassRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@ClassRef_ListID"
                                End If
                                If _ExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _ExpenseLineRet.ClassRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",ClassRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@ClassRef_FullName"
                                End If
                                If _ExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _ExpenseLineRet.SalesTaxCodeRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_ListID"
                                End If
                                If _ExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _ExpenseLineRet.SalesTaxCodeRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is bound as raw text. No check against a fixed
                                ' set of values is made here.
                                If _ExpenseLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", _ExpenseLineRet.BillableStatus)
                                    SQLInsertStr = SQLInsertStr & ",BillableStatus"
                                    SQLInsertStrV = SQLInsertStrV & ",@BillableStatus"
                                End If
                                If _ExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _ExpenseLineRet.SalesRepRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",SalesRepRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesRepRef_ListID"
                                End If
                                If _ExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _ExpenseLineRet.SalesRepRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",SalesRepRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesRepRef_FullName"
                                End If
                                ' CustomField1 through CustomField15 are checked one by one, and
                                ' each empty field is omitted, so a line lists only the custom
                                ' columns it actually has.
                                If _ExpenseLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _ExpenseLineRet.CustomField1)
                                    SQLInsertStr = SQLInsertStr & ",CustomField1"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField1"
                                End If
                                If _ExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _ExpenseLineRet.CustomField2)
                                    SQLInsertStr = SQLInsertStr & ",CustomField2"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField2"
                                End If
                                If _ExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _ExpenseLineRet.CustomField3)
                                    SQLInsertStr = SQLInsertStr & ",CustomField3"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField3"
                                End If
                                If _ExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _ExpenseLineRet.CustomField4)
                                    SQLInsertStr = SQLInsertStr & ",CustomField4"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField4"
                                End If
                                If _ExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _ExpenseLineRet.CustomField5)
                                    SQLInsertStr = SQLInsertStr & ",CustomField5"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField5"
                                End If
                                If _ExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _ExpenseLineRet.CustomField6)
                                    SQLInsertStr = SQLInsertStr & ",CustomField6"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField6"
                                End If
                                If _ExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _ExpenseLineRet.CustomField7)
                                    SQLInsertStr = SQLInsertStr & ",CustomField7"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField7"
                                End If
                                If _ExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _ExpenseLineRet.CustomField8)
                                    SQLInsertStr = SQLInsertStr & ",CustomField8"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField8"
                                End If
                                If _ExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _ExpenseLineRet.CustomField9)
                                    SQLInsertStr = SQLInsertStr & ",CustomField9"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField9"
                                End If
                                If _ExpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _ExpenseLineRet.CustomField10)
                                    SQLInsertStr = SQLInsertStr & ",CustomField10"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField10"
                                End If
                                If _ExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _ExpenseLineRet.CustomField11)
                                    SQLInsertStr = SQLInsertStr & ",CustomField11"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField11"
                                End If
                                If _ExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _ExpenseLineRet.CustomField12)
                                    SQLInsertStr = SQLInsertStr & ",CustomField12"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField12"
                                End If
                                If _ExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _ExpenseLineRet.CustomField13)
                                    SQLInsertStr = SQLInsertStr & ",CustomField13"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField13"
                                End If
                                If _ExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _ExpenseLineRet.CustomField14)
                                    SQLInsertStr = SQLInsertStr & ",CustomField14"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField14"
                                End If
                                If _ExpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _ExpenseLineRet.CustomField15)
                                    SQLInsertStr = SQLInsertStr & ",CustomField15"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is written from the line object exactly as it
                                ' stands. This routine does not copy the credit's TxnID into it.
                                If _ExpenseLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _ExpenseLineRet.PARENT_IDKEY)
                                    SQLInsertStr = SQLInsertStr & ",PARENT_IDKEY"
                                    SQLInsertStrV = SQLInsertStrV & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset sequence number and leaves the column out. Any
                                ' other value, including 0, is written. It is sent as text, and
                                ' the server converts it to the column type.
                                If _ExpenseLineRet.SeqNum <> -1 Then
                                    ' SeqNum is compared with -1 as a number, then bound through
                                    ' ToString. Example: SeqNum 0 is written as "0", while SeqNum
                                    ' -1 omits the column.
                                    .Parameters.AddWithValue("@SeqNum", _ExpenseLineRet.SeqNum.ToString)
                                    SQLInsertStr = SQLInsertStr & ",SeqNum"
                                    SQLInsertStrV = SQLInsertStrV & ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, Amount and SeqNum 2 gives
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )", with @SeqNum bound as "2".
                                SQLStr = SQLStr & SQLInsertStr & " ) VALUES ( " & SQLInsertStrV & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLStr
                            End With

                            ' A failure on one line jumps to the Catch and skips the rest of this
                            ' credit's lines. Lines inserted before the failure stay, and nothing
                            ' here runs in a transaction.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' Raised with an empty name only after all of this credit's lines were
                        ' written. It is not raised when the Catch is taken.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs this credit's failure and continues with the next credit in this
                        ' pass.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & SQLStr & " " & ex.Message, gMyName, False)
                        ' This is recorded under TableNameQB, the same argument used for header
                        ' failures. The log line's SQL text is what shows that the failure was in
                        ' an expense line.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            'ItemLineRet
            For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' Same rule as the expense pass: a credit with no item lines is skipped, and
                ' DeleteChildRecordFromDB is not called for it. Item lines nested inside item
                ' groups are written from the group pass below, not here.
                If _CreditCardCredit.itemLineRetList.Count > 0 Then
                    ' This Try has the same per-credit layout as the expense pass: one failure
                    ' ends the item lines of this credit only.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Runs before the first insert for this credit, keyed by the credit's
                        ' TxnID.
                        DeleteChildRecordFromDB("itemlineret", _CreditCardCredit.TxnID)
                        ' Listeners receive "ItemLineRet" here, matching the status text raised on
                        ' the next line.
                        RaiseEvent ChildTableEvent("ItemLineRet")
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        ' The index restarts at 0 for each credit, so the first line of every
                        ' credit reports 1.
                        Dim itemLineRetCount As Long = 0
                        For Each _ItemLineRet As ItemLineRet In _CreditCardCredit.itemLineRetList
                            itemLineRetCount = itemLineRetCount + 1
                            ' Same reporting as the expense pass, using this credit's index and
                            ' the item line total.
                            RaiseEvent ChildRecordEvent(CInt(itemLineRetCount), CInt(itemLineCount))

                            ' The builders are reset for each line, because the expense pass and
                            ' the previous item line left text in them.
                            SQLInsertStr = ""
                            SQLInsertStrV = ""
                            SQLStr = "INSERT INTO itemlineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID must be non-empty to open the column list, as in the
                                ' expense pass.
                                If _ItemLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text and opens the column list when
                                    ' present.
                                    .Parameters.AddWithValue("@TxnLineID", _ItemLineRet.TxnLineID)
                                    SQLInsertStr = SQLInsertStr & "TxnLineID"
                                    SQLInsertStrV = SQLInsertStrV & "@TxnLineID"
                                End If
                                ' The item reference is stored as separate ListID and FullName
                                ' columns, and each is written only when non-empty.
                                If _ItemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _ItemLineRet.ItemRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",ItemRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@ItemRef_ListID"
                                End If
                                If _ItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _ItemLineRet.ItemRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",ItemRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@ItemRef_FullName"
                                End If
                                If _ItemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _ItemLineRet.SalesRepRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",SalesRepRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesRepRef_ListID"
                                End If
                                If _ItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _ItemLineRet.SalesRepRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",SalesRepRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesRepRef_FullName"
                                End If
                                ' The inventory site and the site location references are each
                                ' stored as a ListID/FullName pair, and each half is omitted when
                                ' empty.
                                If _ItemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _ItemLineRet.InvSiteRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",InvSiteRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@InvSiteRef_ListID"
                                End If
                                If _ItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _ItemLineRet.InvSiteRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",InvSiteRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@InvSiteRef_FullName"
                                End If
                                If _ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _ItemLineRet.InvSiteLocRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",InvSiteLocRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@InvSiteLocRef_ListID"
                                End If
                                If _ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _ItemLineRet.InvSiteLocRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",InvSiteLocRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are both text. Both can be set on the
                                ' same line, and neither is checked against the other.
                                If _ItemLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", _ItemLineRet.SerialNumber)
                                    SQLInsertStr = SQLInsertStr & ",SerialNumber"
                                    SQLInsertStrV = SQLInsertStrV & ",@SerialNumber"
                                End If
                                If _ItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _ItemLineRet.LotNumber)
                                    SQLInsertStr = SQLInsertStr & ",LotNumber"
                                    SQLInsertStrV = SQLInsertStrV & ",@LotNumber"
                                End If
                                If _ItemLineRet.Desc <> "" Then
                                    ' The property Desc is stored in the Description column. DESC
                                    ' is a reserved word in MySQL, so a column named Desc would
                                    ' need quoting in this text.
                                    .Parameters.AddWithValue("@Description", _ItemLineRet.Desc)
                                    ' Both the column name and the parameter name are Description,
                                    ' while the value comes from the Desc property.
                                    SQLInsertStr = SQLInsertStr & ",Description"
                                    SQLInsertStrV = SQLInsertStrV & ",@Description"
                                End If
                                If _ItemLineRet.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are the decimal fields of an item
                                    ' line. Each goes through Convert.ToDecimal under the current
                                    ' culture and throws on text that culture cannot read.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_ItemLineRet.Quantity))
                                    SQLInsertStr = SQLInsertStr & ",Quantity"
                                    SQLInsertStrV = SQLInsertStrV & ",@Quantity"
                                End If
                                ' UnitOfMeasure is text and is stored independently of the
                                ' OverrideUOMSetRef pair that follows.
                                If _ItemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _ItemLineRet.UnitOfMeasure)
                                    SQLInsertStr = SQLInsertStr & ",UnitOfMeasure"
                                    SQLInsertStrV = SQLInsertStrV & ",@UnitOfMeasure"
                                End If
                                If _ItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _ItemLineRet.OverrideUOMSetRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",OverrideUOMSetRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@OverrideUOMSetRef_ListID"
                                End If
                                If _ItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _ItemLineRet.OverrideUOMSetRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",OverrideUOMSetRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@OverrideUOMSetRef_FullName"
                                End If
                                If _ItemLineRet.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_ItemLineRet.Cost))
                                    SQLInsertStr = SQLInsertStr & ",Cost"
                                    SQLInsertStrV = SQLInsertStrV & ",@Cost"
                                End If
                                If _ItemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ItemLineRet.Amount))
                                    SQLInsertStr = SQLInsertStr & ",Amount"
                                    SQLInsertStrV = SQLInsertStrV & ",@Amount"
                                End If
                                If _ItemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _ItemLineRet.CustomerRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",CustomerRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomerRef_ListID"
                                End If
                                If _ItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _ItemLineRet.CustomerRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",CustomerRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomerRef_FullName"
                                End If
                                If _ItemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _ItemLineRet.ClassRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",ClassRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@ClassRef_ListID"
                                End If
                                If _ItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _ItemLineRet.ClassRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",ClassRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@ClassRef_FullName"
                                End If
                                If _ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _ItemLineRet.SalesTaxCodeRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_ListID"
                                End If
                                If _ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _ItemLineRet.SalesTaxCodeRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_FullName"
                                End If
                                If _ItemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", _ItemLineRet.BillableStatus)
                                    SQLInsertStr = SQLInsertStr & ",BillableStatus"
                                    SQLInsertStrV = SQLInsertStrV & ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are checked independently, so a
                                ' line can store one of them without the other.
                                If _ItemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", _ItemLineRet.LinkedTxnID)
                                    SQLInsertStr = SQLInsertStr & ",LinkedTxnID"
                                    SQLInsertStrV = SQLInsertStrV & ",@LinkedTxnID"
                                End If
                                If _ItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", _ItemLineRet.LinkedTxnLineID)
                                    SQLInsertStr = SQLInsertStr & ",LinkedTxnLineID"
                                    SQLInsertStrV = SQLInsertStrV & ",@LinkedTxnLineID"
                                End If
                                ' The custom columns follow the same one-by-one rule as in the
                                ' expense pass, and an empty field is left to the table default.
                                If _ItemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _ItemLineRet.CustomField1)
                                    SQLInsertStr = SQLInsertStr & ",CustomField1"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField1"
                                End If
                                If _ItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _ItemLineRet.CustomField2)
                                    SQLInsertStr = SQLInsertStr & ",CustomField2"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField2"
                                End If
                                If _ItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _ItemLineRet.CustomField3)
                                    SQLInsertStr = SQLInsertStr & ",CustomField3"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField3"
                                End If
                                If _ItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _ItemLineRet.CustomField4)
                                    SQLInsertStr = SQLInsertStr & ",CustomField4"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField4"
                                End If
                                If _ItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _ItemLineRet.CustomField5)
                                    SQLInsertStr = SQLInsertStr & ",CustomField5"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField5"
                                End If
                                If _ItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _ItemLineRet.CustomField6)
                                    SQLInsertStr = SQLInsertStr & ",CustomField6"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField6"
                                End If
                                If _ItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _ItemLineRet.CustomField7)
                                    SQLInsertStr = SQLInsertStr & ",CustomField7"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField7"
                                End If
                                If _ItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _ItemLineRet.CustomField8)
                                    SQLInsertStr = SQLInsertStr & ",CustomField8"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField8"
                                End If
                                If _ItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _ItemLineRet.CustomField9)
                                    SQLInsertStr = SQLInsertStr & ",CustomField9"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField9"
                                End If
                                If _ItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _ItemLineRet.CustomField10)
                                    SQLInsertStr = SQLInsertStr & ",CustomField10"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField10"
                                End If
                                If _ItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _ItemLineRet.CustomField11)
                                    SQLInsertStr = SQLInsertStr & ",CustomField11"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField11"
                                End If
                                If _ItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _ItemLineRet.CustomField12)
                                    SQLInsertStr = SQLInsertStr & ",CustomField12"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField12"
                                End If
                                If _ItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _ItemLineRet.CustomField13)
                                    SQLInsertStr = SQLInsertStr & ",CustomField13"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField13"
                                End If
                                If _ItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _ItemLineRet.CustomField14)
                                    SQLInsertStr = SQLInsertStr & ",CustomField14"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField14"
                                End If
                                If _ItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _ItemLineRet.CustomField15)
                                    SQLInsertStr = SQLInsertStr & ",CustomField15"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is written from the line object as it stands, the
                                ' same as in the expense pass.
                                If _ItemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _ItemLineRet.PARENT_IDKEY)
                                    SQLInsertStr = SQLInsertStr & ",PARENT_IDKEY"
                                    SQLInsertStrV = SQLInsertStrV & ",@PARENT_IDKEY"
                                End If
                                ' Written only when non-empty. Otherwise the column is left out
                                ' and takes its table default.
                                If _ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' For item lines listed directly on a credit, this column is
                                    ' written only if the line object already carries a value.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _ItemLineRet.GroupPARENT_IDKEY)
                                    SQLInsertStr = SQLInsertStr & ",GroupPARENT_IDKEY"
                                    SQLInsertStrV = SQLInsertStrV & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 means unset and is left out. Other values are sent as text.
                                If _ItemLineRet.SeqNum <> -1 Then
                                    ' Example: SeqNum 3 is bound as the text "3".
                                    .Parameters.AddWithValue("@SeqNum", _ItemLineRet.SeqNum.ToString)
                                    SQLInsertStr = SQLInsertStr & ",SeqNum"
                                    SQLInsertStrV = SQLInsertStrV & ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, ItemRef_ListID and Quantity
                                ' gives "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity )".
                                SQLStr = SQLStr & SQLInsertStr & " ) VALUES ( " & SQLInsertStrV & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLStr
                            End With

                            ' A failure here ends this credit's item line pass. Earlier lines of
                            ' the credit stay inserted, and the pass continues with the next
                            ' credit.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' Raised only when every item line of this credit was written, marking the
                        ' end of this credit's item lines for listeners.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The logged text is the itemlineret statement that failed, together with
                        ' the credit's TxnID.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & SQLStr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            'ItemGroupLineRet
            For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' Credits without item group lines are skipped, so neither the group rows nor
                ' their nested item lines are passed to DeleteChildRecordFromDB for them.
                If _CreditCardCredit.itemGroupLineRetList.Count > 0 Then
                    ' This Try also covers the nested item line inserts, so any failure inside a
                    ' group also stops the rest of that credit's groups.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Runs before the first group insert for this credit, keyed by the
                        ' credit's TxnID.
                        DeleteChildRecordFromDB("itemgrouplineret", _CreditCardCredit.TxnID)
                        ' Listeners receive "ItemGroupLine" here, not the table name
                        ' itemgrouplineret.
                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        ' The status text also uses the name ItemGroupLine rather than the table
                        ' name.
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        Dim itemGroupLineRetCount As Long = 0
                        ' Groups are handled one at a time: each group row is inserted, then its
                        ' nested item lines are deleted and rewritten, before the next group
                        ' starts.
                        For Each _itemGroupLineRet As ItemGroupLineRet In _CreditCardCredit.itemGroupLineRetList
                            itemGroupLineRetCount = itemGroupLineRetCount + 1
                            ' Progress is reported per group row only; the nested item lines below
                            ' raise no events.
                            RaiseEvent ChildRecordEvent(CInt(itemGroupLineRetCount), CInt(itemGroupLineCount))

                            SQLInsertStr = ""
                            SQLInsertStrV = ""
                            SQLStr = "INSERT INTO itemgrouplineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID opens the column list and is also the key passed to
                                ' DeleteChildRecordFromDB for the nested item lines further down.
                                If _itemGroupLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text. The same value is later used as
                                    ' the key for the nested itemlineret delete.
                                    .Parameters.AddWithValue("@TxnLineID", _itemGroupLineRet.TxnLineID)
                                    SQLInsertStr = SQLInsertStr & "TxnLineID"
                                    SQLInsertStrV = SQLInsertStrV & "@TxnLineID"
                                End If
                                If _itemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _itemGroupLineRet.ItemRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",ItemRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@ItemRef_ListID"
                                End If
                                If _itemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _itemGroupLineRet.ItemRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",ItemRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@ItemRef_FullName"
                                End If
                                ' A group row can store both an ItemRef pair and an ItemGroupRef
                                ' pair, and each half of each pair is optional.
                                If _itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _itemGroupLineRet.ItemGroupRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",ItemGroupRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@ItemGroupRef_ListID"
                                End If
                                If _itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _itemGroupLineRet.ItemGroupRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",ItemGroupRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@ItemGroupRef_FullName"
                                End If
                                If _itemGroupLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", _itemGroupLineRet.Desc)
                                    SQLInsertStr = SQLInsertStr & ",Description"
                                    SQLInsertStrV = SQLInsertStrV & ",@Description"
                                End If
                                ' Quantity and TotalAmount are the group's decimal fields. Both
                                ' are parsed under the current culture, and a failure stops this
                                ' credit's group pass.
                                If _itemGroupLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemGroupLineRet.Quantity))
                                    SQLInsertStr = SQLInsertStr & ",Quantity"
                                    SQLInsertStrV = SQLInsertStrV & ",@Quantity"
                                End If
                                If _itemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _itemGroupLineRet.UnitOfMeasure)
                                    SQLInsertStr = SQLInsertStr & ",UnitOfMeasure"
                                    SQLInsertStrV = SQLInsertStrV & ",@UnitOfMeasure"
                                End If
                                If _itemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemGroupLineRet.OverrideUOMSetRef_ListID)
                                    SQLInsertStr = SQLInsertStr & ",OverrideUOMSetRef_ListID"
                                    SQLInsertStrV = SQLInsertStrV & ",@OverrideUOMSetRef_ListID"
                                End If
                                If _itemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemGroupLineRet.OverrideUOMSetRef_FullName)
                                    SQLInsertStr = SQLInsertStr & ",OverrideUOMSetRef_FullName"
                                    SQLInsertStrV = SQLInsertStrV & ",@OverrideUOMSetRef_FullName"
                                End If
                                If _itemGroupLineRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_itemGroupLineRet.TotalAmount))
                                    SQLInsertStr = SQLInsertStr & ",TotalAmount"
                                    SQLInsertStrV = SQLInsertStrV & ",@TotalAmount"
                                End If

                                ' Custom fields on group rows follow the same one-by-one rule as
                                ' on the other line types.
                                If _itemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _itemGroupLineRet.CustomField1)
                                    SQLInsertStr = SQLInsertStr & ",CustomField1"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField1"
                                End If
                                If _itemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _itemGroupLineRet.CustomField2)
                                    SQLInsertStr = SQLInsertStr & ",CustomField2"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField2"
                                End If
                                If _itemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _itemGroupLineRet.CustomField3)
                                    SQLInsertStr = SQLInsertStr & ",CustomField3"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField3"
                                End If
                                If _itemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _itemGroupLineRet.CustomField4)
                                    SQLInsertStr = SQLInsertStr & ",CustomField4"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField4"
                                End If
                                If _itemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _itemGroupLineRet.CustomField5)
                                    SQLInsertStr = SQLInsertStr & ",CustomField5"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField5"
                                End If
                                If _itemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _itemGroupLineRet.CustomField6)
                                    SQLInsertStr = SQLInsertStr & ",CustomField6"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField6"
                                End If
                                If _itemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _itemGroupLineRet.CustomField7)
                                    SQLInsertStr = SQLInsertStr & ",CustomField7"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField7"
                                End If
                                If _itemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _itemGroupLineRet.CustomField8)
                                    SQLInsertStr = SQLInsertStr & ",CustomField8"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField8"
                                End If
                                If _itemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _itemGroupLineRet.CustomField9)
                                    SQLInsertStr = SQLInsertStr & ",CustomField9"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField9"
                                End If
                                If _itemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _itemGroupLineRet.CustomField10)
                                    SQLInsertStr = SQLInsertStr & ",CustomField10"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField10"
                                End If
                                If _itemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _itemGroupLineRet.CustomField11)
                                    SQLInsertStr = SQLInsertStr & ",CustomField11"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField11"
                                End If
                                If _itemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _itemGroupLineRet.CustomField12)
                                    SQLInsertStr = SQLInsertStr & ",CustomField12"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField12"
                                End If
                                If _itemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _itemGroupLineRet.CustomField13)
                                    SQLInsertStr = SQLInsertStr & ",CustomField13"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField13"
                                End If
                                If _itemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _itemGroupLineRet.CustomField14)
                                    SQLInsertStr = SQLInsertStr & ",CustomField14"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField14"
                                End If
                                If _itemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _itemGroupLineRet.CustomField15)
                                    SQLInsertStr = SQLInsertStr & ",CustomField15"
                                    SQLInsertStrV = SQLInsertStrV & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY on the group row comes from the group object
                                ' itself, not from the credit's TxnID.
                                If _itemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemGroupLineRet.PARENT_IDKEY)
                                    SQLInsertStr = SQLInsertStr & ",PARENT_IDKEY"
                                    SQLInsertStrV = SQLInsertStrV & ",@PARENT_IDKEY"
                                End If
                                ' As with the other line types, -1 omits the column and any other
                                ' value is bound as text.
                                If _itemGroupLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemGroupLineRet.SeqNum.ToString)
                                    SQLInsertStr = SQLInsertStr & ",SeqNum"
                                    SQLInsertStrV = SQLInsertStrV & ",@SeqNum"
                                End If

                                ' Same assembly as the other child inserts: the first column has
                                ' no comma and every later one adds its own.
                                SQLStr = SQLStr & SQLInsertStr & " ) VALUES ( " & SQLInsertStrV & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLStr
                            End With

                            ' The group row is inserted before its nested lines. If a nested line
                            ' fails later, the group row remains in the table while some of its
                            ' lines are missing.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                            ' After each group row is inserted, DeleteChildRecordFromDB is called
                            ' on itemlineret with the group's TxnLineID rather than the credit's
                            ' TxnID. The group's nested item lines are then inserted into the same
                            ' itemlineret table that the item line pass writes to. No
                            ' ChildRecordEvent is raised for these nested lines.
                            DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                            ' This inner loop reuses SQLStr and both list builders. When a nested
                            ' insert fails, the Catch below logs the nested itemlineret statement,
                            ' not the group statement.
                            For Each _ItemLineRet As ItemLineRet In _itemGroupLineRet.itemLineRetList
                                ' The builders are reset again here. After this loop they hold the
                                ' last nested line's text, not the group's.
                                SQLInsertStr = ""
                                SQLInsertStrV = ""
                                SQLStr = "INSERT INTO itemlineret ( "

                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()
                                    ' Each nested line opens its list with TxnLineID, like
                                    ' standalone item lines.
                                    If _ItemLineRet.TxnLineID <> "" Then
                                        ' Nested lines are written with the same itemlineret
                                        ' column set as the item line pass; only the source list
                                        ' differs.
                                        .Parameters.AddWithValue("@TxnLineID", _ItemLineRet.TxnLineID)
                                        SQLInsertStr = SQLInsertStr & "TxnLineID"
                                        SQLInsertStrV = SQLInsertStrV & "@TxnLineID"
                                    End If
                                    If _ItemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", _ItemLineRet.ItemRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",ItemRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@ItemRef_ListID"
                                    End If
                                    If _ItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", _ItemLineRet.ItemRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",ItemRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@ItemRef_FullName"
                                    End If
                                    If _ItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", _ItemLineRet.SalesRepRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",SalesRepRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@SalesRepRef_ListID"
                                    End If
                                    If _ItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", _ItemLineRet.SalesRepRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",SalesRepRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@SalesRepRef_FullName"
                                    End If
                                    If _ItemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", _ItemLineRet.InvSiteRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",InvSiteRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@InvSiteRef_ListID"
                                    End If
                                    If _ItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", _ItemLineRet.InvSiteRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",InvSiteRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@InvSiteRef_FullName"
                                    End If
                                    If _ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _ItemLineRet.InvSiteLocRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",InvSiteLocRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@InvSiteLocRef_ListID"
                                    End If
                                    If _ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _ItemLineRet.InvSiteLocRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",InvSiteLocRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@InvSiteLocRef_FullName"
                                    End If
                                    If _ItemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", _ItemLineRet.SerialNumber)
                                        SQLInsertStr = SQLInsertStr & ",SerialNumber"
                                        SQLInsertStrV = SQLInsertStrV & ",@SerialNumber"
                                    End If
                                    If _ItemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", _ItemLineRet.LotNumber)
                                        SQLInsertStr = SQLInsertStr & ",LotNumber"
                                        SQLInsertStrV = SQLInsertStrV & ",@LotNumber"
                                    End If
                                    If _ItemLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", _ItemLineRet.Desc)
                                        SQLInsertStr = SQLInsertStr & ",Description"
                                        SQLInsertStrV = SQLInsertStrV & ",@Description"
                                    End If
                                    ' Quantity, Cost and Amount are converted with
                                    ' Convert.ToDecimal here as well, so one bad value ends the
                                    ' nested lines of this group and every later group of the
                                    ' credit.
                                    If _ItemLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_ItemLineRet.Quantity))
                                        SQLInsertStr = SQLInsertStr & ",Quantity"
                                        SQLInsertStrV = SQLInsertStrV & ",@Quantity"
                                    End If
                                    If _ItemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", _ItemLineRet.UnitOfMeasure)
                                        SQLInsertStr = SQLInsertStr & ",UnitOfMeasure"
                                        SQLInsertStrV = SQLInsertStrV & ",@UnitOfMeasure"
                                    End If
                                    If _ItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _ItemLineRet.OverrideUOMSetRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",OverrideUOMSetRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If _ItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _ItemLineRet.OverrideUOMSetRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",OverrideUOMSetRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If _ItemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_ItemLineRet.Cost))
                                        SQLInsertStr = SQLInsertStr & ",Cost"
                                        SQLInsertStrV = SQLInsertStrV & ",@Cost"
                                    End If
                                    If _ItemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_ItemLineRet.Amount))
                                        SQLInsertStr = SQLInsertStr & ",Amount"
                                        SQLInsertStrV = SQLInsertStrV & ",@Amount"
                                    End If
                                    If _ItemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", _ItemLineRet.CustomerRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",CustomerRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomerRef_ListID"
                                    End If
                                    If _ItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", _ItemLineRet.CustomerRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",CustomerRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomerRef_FullName"
                                    End If
                                    If _ItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", _ItemLineRet.ClassRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",ClassRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@ClassRef_ListID"
                                    End If
                                    If _ItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", _ItemLineRet.ClassRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",ClassRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@ClassRef_FullName"
                                    End If
                                    If _ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _ItemLineRet.SalesTaxCodeRef_ListID)
                                        SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_ListID"
                                        SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If _ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _ItemLineRet.SalesTaxCodeRef_FullName)
                                        SQLInsertStr = SQLInsertStr & ",SalesTaxCodeRef_FullName"
                                        SQLInsertStrV = SQLInsertStrV & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If _ItemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", _ItemLineRet.BillableStatus)
                                        SQLInsertStr = SQLInsertStr & ",BillableStatus"
                                        SQLInsertStrV = SQLInsertStrV & ",@BillableStatus"
                                    End If
                                    If _ItemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", _ItemLineRet.LinkedTxnID)
                                        SQLInsertStr = SQLInsertStr & ",LinkedTxnID"
                                        SQLInsertStrV = SQLInsertStrV & ",@LinkedTxnID"
                                    End If
                                    If _ItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", _ItemLineRet.LinkedTxnLineID)
                                        SQLInsertStr = SQLInsertStr & ",LinkedTxnLineID"
                                        SQLInsertStrV = SQLInsertStrV & ",@LinkedTxnLineID"
                                    End If
                                    If _ItemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", _ItemLineRet.CustomField1)
                                        SQLInsertStr = SQLInsertStr & ",CustomField1"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField1"
                                    End If
                                    If _ItemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", _ItemLineRet.CustomField2)
                                        SQLInsertStr = SQLInsertStr & ",CustomField2"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField2"
                                    End If
                                    If _ItemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", _ItemLineRet.CustomField3)
                                        SQLInsertStr = SQLInsertStr & ",CustomField3"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField3"
                                    End If
                                    If _ItemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", _ItemLineRet.CustomField4)
                                        SQLInsertStr = SQLInsertStr & ",CustomField4"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField4"
                                    End If
                                    If _ItemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", _ItemLineRet.CustomField5)
                                        SQLInsertStr = SQLInsertStr & ",CustomField5"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField5"
                                    End If
                                    If _ItemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", _ItemLineRet.CustomField6)
                                        SQLInsertStr = SQLInsertStr & ",CustomField6"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField6"
                                    End If
                                    If _ItemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", _ItemLineRet.CustomField7)
                                        SQLInsertStr = SQLInsertStr & ",CustomField7"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField7"
                                    End If
                                    If _ItemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", _ItemLineRet.CustomField8)
                                        SQLInsertStr = SQLInsertStr & ",CustomField8"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField8"
                                    End If
                                    If _ItemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", _ItemLineRet.CustomField9)
                                        SQLInsertStr = SQLInsertStr & ",CustomField9"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField9"
                                    End If
                                    If _ItemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", _ItemLineRet.CustomField10)
                                        SQLInsertStr = SQLInsertStr & ",CustomField10"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField10"
                                    End If
                                    If _ItemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", _ItemLineRet.CustomField11)
                                        SQLInsertStr = SQLInsertStr & ",CustomField11"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField11"
                                    End If
                                    If _ItemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", _ItemLineRet.CustomField12)
                                        SQLInsertStr = SQLInsertStr & ",CustomField12"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField12"
                                    End If
                                    If _ItemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", _ItemLineRet.CustomField13)
                                        SQLInsertStr = SQLInsertStr & ",CustomField13"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField13"
                                    End If
                                    If _ItemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", _ItemLineRet.CustomField14)
                                        SQLInsertStr = SQLInsertStr & ",CustomField14"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField14"
                                    End If
                                    If _ItemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", _ItemLineRet.CustomField15)
                                        SQLInsertStr = SQLInsertStr & ",CustomField15"
                                        SQLInsertStrV = SQLInsertStrV & ",@CustomField15"
                                    End If
                                    If _ItemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", _ItemLineRet.PARENT_IDKEY)
                                        SQLInsertStr = SQLInsertStr & ",PARENT_IDKEY"
                                        SQLInsertStrV = SQLInsertStrV & ",@PARENT_IDKEY"
                                    End If
                                    ' Written only when non-empty, the same as in the item line
                                    ' pass.
                                    If _ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        ' For nested lines this column holds whatever the line
                                        ' object carries. This routine does not fill it from the
                                        ' group's TxnLineID.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _ItemLineRet.GroupPARENT_IDKEY)
                                        SQLInsertStr = SQLInsertStr & ",GroupPARENT_IDKEY"
                                        SQLInsertStrV = SQLInsertStrV & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 means unset and is left out. Other values are sent as
                                    ' text.
                                    If _ItemLineRet.SeqNum <> -1 Then
                                        ' Example: SeqNum 1 is bound as "1", and SeqNum -1 leaves
                                        ' the column out.
                                        .Parameters.AddWithValue("@SeqNum", _ItemLineRet.SeqNum.ToString)
                                        SQLInsertStr = SQLInsertStr & ",SeqNum"
                                        SQLInsertStrV = SQLInsertStrV & ",@SeqNum"
                                    End If

                                    ' The nested insert is assembled the same way as the other
                                    ' inserts: the first column has no comma, and every later
                                    ' column adds its own.
                                    SQLStr = SQLStr & SQLInsertStr & " ) VALUES ( " & SQLInsertStrV & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLStr
                                End With

                                ' A failure here jumps straight to the Catch. That skips the
                                ' remaining nested lines of this group and every later group of
                                ' the same credit. Rows already inserted for this credit stay.
                                commandMySQL.ExecuteNonQuery()
                                ' Disposed after a successful insert. The next nested line then
                                ' starts with a fresh command.
                                commandMySQL.Dispose()
                            Next

                        Next
                        ' Raised only after every group and nested line of this credit was
                        ' written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The text logged here may be a nested itemlineret statement rather than
                        ' the group statement, since both share SQLStr.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & SQLStr & " " & ex.Message, gMyName, False)
                        ' Recorded under TableNameQB, like every other failure in this routine, so
                        ' only the log line shows whether a group row or a nested line failed.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub

#End Region

End Class
