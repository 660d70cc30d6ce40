Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class CreditCardCredits

#Region "Properties"


#End Region

#Region "SQL Server"

    ''' <summary>
    ''' Writes each credit to creditcardcredit, updating when a row with its TxnID exists and
    ''' inserting otherwise. When sub-table population is on, it then replaces the credit's expense,
    ''' item and item-group lines. Only non-empty string fields are sent, and numeric, date and
    ''' boolean text is parsed here, so bad text fails only that one record. Errors are logged per
    ''' record and the run goes on, while cancellation stops at the next check.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _CreditCardCreditList As List(Of CreditCardCredit))

        ' These strings are shared by every record and pass. insertSQL keeps the last text built
        ' so that each Catch can log it.
        Dim SelectString As String = ""
        ' insertSQL is set only when the update or insert branch starts. If the COUNT lookup for a
        ' credit throws, the Catch logs the text left over from the previous credit, or an empty
        ' string when the first credit fails there.
        Dim insertSQL As String = ""
        ' colSQL collects the comma-separated column names of an INSERT in the order the fields
        ' are checked. It is joined with valSQL only once every field of the record has been
        ' looked at.
        Dim colSQL As String = ""
        ' valSQL holds the @-placeholders that pair with colSQL. SQL Server matches INSERT columns
        ' to VALUES by position, so the nth placeholder must belong to the nth column, and each
        ' field block appends to both strings together.
        Dim valSQL As String = ""
        ' existingCount is held as Object because ExecuteScalar returns Object. Before any lookup has
        ' run, its starting value 0 sends a credit to the insert branch.
        Dim existingCount As Object = 0
        ' These totals sum the line counts of the credits whose upsert got through. They are the
        ' denominator passed to ChildRecordEvent for progress.
        Dim totalExpenselineretAdded As Long = 0
        ' This total counts only the direct item lines of each credit. Lines nested inside item
        ' groups are never added to it, so they are not part of any progress denominator.
        Dim totalItemlineretAdded As Long = 0
        ' This total counts one per group line, whatever the group holds. For example, a credit
        ' with two groups of three nested lines each adds 2 here.
        Dim totalItemgrouplineretAdded As Long = 0
        ' Each credit has its own Try, so one bad record is logged and the rest are still written.
        For Each obj As CreditCardCredit In _CreditCardCreditList
            ' The Try covers the whole upsert of one credit, from the COUNT lookup through the
            ' progress totals. An exception at any point skips the rest of this credit, and the
            ' For Each moves on to the next one.
            Try
                ' One status message is raised per credit before its lookup.
                RaiseEvent StatusEvent("Sending to database: CreditCardCredit")

                ' This check comes before any SQL for this credit. Returning here also skips all
                ' child passes, so rows already written stay and nothing after this credit is
                ' sent.
                If gCancel Then
                    ' CancelEvent is raised once, for the credit where the flag was seen. gCancel
                    ' is not cleared in this method, so the flag is still set when control returns
                    ' to the caller.
                    RaiseEvent CancelEvent()
                    ' A Return inside a Try does not run the Catch, so a cancel is neither written
                    ' to the error log nor recorded through NewError.
                    Return
                End If


                ' The existence lookup runs when user data is supported, when gAppendData is
                ' empty, or when the table already has rows. Otherwise no COUNT query is issued
                ' for this credit.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The TxnID goes in as a named parameter rather than being concatenated into
                    ' the text. Quote characters in an ID are therefore sent as part of the value
                    ' and never parsed as SQL.
                    SelectString = "SELECT COUNT(*) FROM creditcardcredit " & _
                                    "WHERE TxnID = @TxnID"
                    ' oConnSQL must already be open. Otherwise ExecuteScalar throws
                    ' InvalidOperationException and the Catch logs it against this credit.
                    commandSQL = New SqlCommand(SelectString, oConnSQL)
                    ' AddWithValue with Nothing would leave the parameter unsupplied and make the
                    ' query throw. A missing TxnID is therefore sent as an empty string and counts
                    ' only rows stored with an empty TxnID.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(obj.TxnID, ""))
                    ' COUNT(*) always yields one row, so ExecuteScalar returns an Integer, 0 when
                    ' no row has this TxnID. existingCount is not reset per credit, so a later
                    ' credit that skips the lookup is routed by the count left from the last
                    ' credit that was looked up.
                    existingCount = commandSQL.ExecuteScalar()
                End If

                ' COUNT(*) comes back boxed as an Integer and is compared late-bound. Any count
                ' above zero, duplicates included, takes the update branch.
                If existingCount > 0 Then
                    ' Do an update
                    insertSQL = "UPDATE creditcardcredit Set "
                    ' A new SqlCommand is built for the update and assigned to commandSQL, which
                    ' is declared outside this method. This replaces the COUNT command created
                    ' just above.
                    commandSQL = New SqlCommand
                    With commandSQL

                        ' Clearing a brand-new command removes nothing. The list starts empty for
                        ' every credit either way, so no parameter from an earlier credit can
                        ' reach this statement.
                        .Parameters.Clear()
                        ' Only this first assignment is written without a leading comma. Every
                        ' field after it is appended with a comma in front.
                        If obj.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, the Catch below logs it, and this
                            ' credit is neither written nor counted.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(obj.TimeCreated))
                            ' With TimeCreated set, the text so far is "UPDATE creditcardcredit
                            ' Set TimeCreated=@TimeCreated", and the next field added starts with
                            ' a comma.
                            insertSQL = insertSQL & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified uses the same culture-dependent date parse as TimeCreated.
                        ' When it is blank, no SET piece is added, so the stored TimeModified is
                        ' left as it is.
                        If obj.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(obj.TimeModified))
                            insertSQL = insertSQL & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text exactly as received, with no parsing, so
                        ' any non-empty value is accepted and written.
                        If obj.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", obj.EditSequence)
                            insertSQL = insertSQL & ",EditSequence=@EditSequence"
                        End If
                        If obj.TxnNumber <> "" Then
                            ' Int32.Parse accepts only a whole number within the Int32 range. Text
                            ' such as "12.0", or a value above 2147483647, throws and the credit
                            ' is skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(obj.TxnNumber))
                            insertSQL = insertSQL & ",TxnNumber=@TxnNumber"
                        End If
                        ' Fields with an Else branch always appear in SET, so a blank value writes
                        ' NULL over the stored column. Fields without an Else, such as TxnDate or
                        ' Amount, are left out of SET when blank and keep their stored value.
                        If obj.AccountRef_ListID <> "" Then
                            ' The account, payee, currency, RefNumber and Memo fields always bind
                            ' a parameter, either the value or DBNull. This keeps each @-name
                            ' placed in SET matched by a parameter of the same name.
                            .Parameters.AddWithValue("@AccountRef_ListID", obj.AccountRef_ListID)
                        Else
                            ' System.Convert.DBNull is DBNull.Value, which SqlClient sends as SQL
                            ' NULL.
                            .Parameters.AddWithValue("@AccountRef_ListID", System.Convert.DBNull)
                        End If
                        ' This SET piece is added whether or not the value is blank, so the column
                        ' is always part of the update.
                        insertSQL = insertSQL & ",AccountRef_ListID=@AccountRef_ListID"
                        ' The full name is checked separately from the ListID. A record can end up
                        ' with a ListID stored and a NULL full name, or the reverse, if only one
                        ' of the two is filled.
                        If obj.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", obj.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",AccountRef_FullName=@AccountRef_FullName"
                        ' The payee reference follows the same value-or-NULL rule. A record whose
                        ' payee fields are blank clears both payee columns on update.
                        If obj.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", obj.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        ' The payee full name is bound on its own, so the payee columns are
                        ' written together but each from its own property.
                        If obj.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", obj.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        ' TxnDate has no NULL branch. A blank date keeps the stored date, unlike a
                        ' blank payee, which overwrites the stored payee with NULL.
                        If obj.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(obj.TxnDate))
                            insertSQL = insertSQL & ",TxnDate=@TxnDate"
                        End If
                        If obj.Amount <> "" Then
                            ' Convert.ToDecimal reads the current culture. Under en-US, "1,234.50"
                            ' becomes 1234.50, while a culture with a comma decimal separator
                            ' reads the same text differently or rejects it.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(obj.Amount))
                            insertSQL = insertSQL & ",Amount=@Amount"
                        End If
                        ' The currency reference columns are reset to NULL when blank.
                        ' ExchangeRate and AmountInHomeCurrency below keep their stored values
                        ' when blank, because they have no Else branch.
                        If obj.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", obj.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If obj.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", obj.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If obj.ExchangeRate <> "" Then
                            ' ExchangeRate goes through Convert.ToDecimal with the current
                            ' culture, the same as Amount. Text it cannot read throws, and this
                            ' credit's update is skipped.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(obj.ExchangeRate))
                            insertSQL = insertSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        If obj.AmountInHomeCurrency <> "" Then
                            ' Text that parses but falls outside the Decimal range throws
                            ' OverflowException. The Catch handles that the same way as a format
                            ' error.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(obj.AmountInHomeCurrency))
                            insertSQL = insertSQL & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber stays text, so a value such as "007" keeps its leading zeros.
                        If obj.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", obj.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",RefNumber=@RefNumber"
                        ' The column is bracket-quoted so it is always read as a column name. The
                        ' parameter @FooMemo has a different name from the column, and the name
                        ' must match in the parameter and in the text.
                        If obj.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", obj.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", System.Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",[Memo]=@FooMemo"
                        If obj.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on text accepts only "True" or "False", in any
                            ' letter case. Values such as "1" or "Y" throw FormatException and the
                            ' credit is skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(obj.IsTaxIncluded))
                            insertSQL = insertSQL & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If obj.SalesTaxCodeRef_ListID <> "" Then
                            ' This field has no Else branch, so a blank sales tax code leaves the
                            ' stored one in place. The account, payee, currency, RefNumber and
                            ' Memo fields above are reset to NULL instead.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", obj.SalesTaxCodeRef_ListID)
                            insertSQL = insertSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        ' SalesTaxCodeRef_FullName is checked independently of the ListID above,
                        ' so either one can be written without the other.
                        If obj.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", obj.SalesTaxCodeRef_FullName)
                            insertSQL = insertSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If obj.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a string parameter, not converted to a
                            ' Guid, so malformed text is not caught at this point.
                            .Parameters.AddWithValue("@ExternalGUID", obj.ExternalGUID)
                            insertSQL = insertSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        If obj.UserData <> "" Then
                            ' Both the update and the insert write UserData only when it is
                            ' non-empty, so a blank value never clears a stored one.
                            .Parameters.AddWithValue("@UserData", obj.UserData)
                            insertSQL = insertSQL & ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated blank but TimeModified set, the text reads
                        ' "UPDATE creditcardcredit Set ,TimeModified=@TimeModified,..." and this
                        ' Replace turns it into "Set TimeModified=...". Only @-names appear in the
                        ' text, so a value containing "Set ," cannot be affected.
                        ' AccountRef_ListID is always appended, so SET is never empty.
                        insertSQL = insertSQL.Replace("Set ,", "Set ")

                        ' The row is matched on TxnID, the same key the count query used. Every
                        ' row counted there is rewritten with these values.
                        If obj.TxnID <> "" Then
                            ' TxnID is added after all the SET parameters. SqlClient binds
                            ' parameters by name, so their order in the collection does not
                            ' matter.
                            .Parameters.AddWithValue("@TxnID", obj.TxnID)
                            ' The WHERE clause is appended after the Replace, so the Replace only
                            ' ever works on the SET part of the statement.
                            insertSQL = insertSQL & " WHERE TxnID=@TxnID"
                        End If

                        ' The connection must be open here as well, or ExecuteNonQuery throws and
                        ' this credit's update is lost.
                        .Connection = oConnSQL
                        ' CommandType.Text makes SqlClient send insertSQL as a parameterised batch
                        ' rather than treating it as a stored procedure name.
                        .CommandType = CommandType.Text
                        '------------------------------------------------------------------------------------------------------
                        .CommandText = insertSQL
                        '------------------------------------------------------------------------------------------------------
                    End With 'commandSQL
                    ' Every parameter added above is referenced in the text under the same
                    ' condition. A new field needs both its parameter and its SET piece, added
                    ' together.
                    commandSQL.ExecuteNonQuery()
                    ' Dispose releases only the command object. The connection in oConnSQL stays
                    ' open for the next credit and for the child passes.
                    commandSQL.Dispose()

                    ' gRowsUpdated and gRowsAdded are not reset in this method, so they keep
                    ' adding across calls. Their sum drives the record progress below.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    ' Do an insert
                    colSQL = ""
                    ' colSQL and valSQL are reset for each credit. They are built in step, with
                    ' one entry each per non-empty field.
                    valSQL = ""

                    ' Unlike the update, blank fields are left out of the column list entirely
                    ' rather than sent as NULL. Those columns get whatever the table supplies on
                    ' insert.
                    insertSQL = "INSERT INTO creditcardcredit ( "

                    ' Each insert also gets a fresh command, so the parameter list holds only this
                    ' credit's values.
                    commandSQL = New SqlCommand
                    With commandSQL

                        '-- clear any existing parameters
                        .Parameters.Clear()

                        '-- add param values one at a time
                        If obj.TxnID <> "" Then
                            ' TxnID leads both lists without a comma, and every later field is
                            ' appended with a comma prefix.
                            .Parameters.AddWithValue("@TxnID", obj.TxnID)
                            colSQL = colSQL & "TxnID"
                            valSQL = valSQL & "@TxnID"
                        End If
                        If obj.TimeCreated <> "" Then
                            ' The same culture-dependent date parse as in the update applies;
                            ' unreadable text skips the insert for this credit.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(obj.TimeCreated))
                            ' Worked example: with TxnID and TimeCreated set, colSQL becomes
                            ' "TxnID,TimeCreated" and valSQL "@TxnID,@TimeCreated". The two grow
                            ' in lockstep.
                            colSQL = colSQL & ",TimeCreated"
                            valSQL = valSQL & ",@TimeCreated"
                        End If
                        If obj.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(obj.TimeModified))
                            colSQL = colSQL & ",TimeModified"
                            valSQL = valSQL & ",@TimeModified"
                        End If
                        ' EditSequence is inserted as text, matching the update branch.
                        If obj.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", obj.EditSequence)
                            colSQL = colSQL & ",EditSequence"
                            valSQL = valSQL & ",@EditSequence"
                        End If
                        If obj.TxnNumber <> "" Then
                            ' The same whole-number rule as in the update applies to TxnNumber
                            ' here.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(obj.TxnNumber))
                            colSQL = colSQL & ",TxnNumber"
                            valSQL = valSQL & ",@TxnNumber"
                        End If
                        ' A blank AccountRef_ListID is simply left out here, whereas the update
                        ' binds DBNull for it. On a new row the column then gets the table's
                        ' default rather than an explicit value.
                        If obj.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", obj.AccountRef_ListID)
                            colSQL = colSQL & ",AccountRef_ListID"
                            valSQL = valSQL & ",@AccountRef_ListID"
                        End If
                        If obj.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", obj.AccountRef_FullName)
                            colSQL = colSQL & ",AccountRef_FullName"
                            valSQL = valSQL & ",@AccountRef_FullName"
                        End If
                        ' Payee reference fields are each included only when non-empty, so an
                        ' insert can carry a payee ListID without its full name.
                        If obj.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", obj.PayeeEntityRef_ListID)
                            colSQL = colSQL & ",PayeeEntityRef_ListID"
                            valSQL = valSQL & ",@PayeeEntityRef_ListID"
                        End If
                        If obj.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", obj.PayeeEntityRef_FullName)
                            colSQL = colSQL & ",PayeeEntityRef_FullName"
                            valSQL = valSQL & ",@PayeeEntityRef_FullName"
                        End If
                        ' TxnDate uses the same date parse as in the update and is omitted when
                        ' blank.
                        If obj.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(obj.TxnDate))
                            colSQL = colSQL & ",TxnDate"
                            valSQL = valSQL & ",@TxnDate"
                        End If
                        If obj.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(obj.Amount))
                            colSQL = colSQL & ",Amount"
                            valSQL = valSQL & ",@Amount"
                        End If
                        ' Currency fields are optional on insert. A credit without currency data
                        ' gets no currency columns in the statement at all.
                        If obj.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", obj.CurrencyRef_ListID)
                            colSQL = colSQL & ",CurrencyRef_ListID"
                            valSQL = valSQL & ",@CurrencyRef_ListID"
                        End If
                        If obj.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", obj.CurrencyRef_FullName)
                            colSQL = colSQL & ",CurrencyRef_FullName"
                            valSQL = valSQL & ",@CurrencyRef_FullName"
                        End If
                        If obj.ExchangeRate <> "" Then
                            ' ExchangeRate and AmountInHomeCurrency use the same culture-dependent
                            ' decimal conversion as Amount. A parse failure aborts this credit's
                            ' insert before anything is sent.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(obj.ExchangeRate))
                            colSQL = colSQL & ",ExchangeRate"
                            valSQL = valSQL & ",@ExchangeRate"
                        End If
                        If obj.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(obj.AmountInHomeCurrency))
                            colSQL = colSQL & ",AmountInHomeCurrency"
                            valSQL = valSQL & ",@AmountInHomeCurrency"
                        End If
                        ' RefNumber is inserted as text only when present, so its leading zeros
                        ' are kept.
                        If obj.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", obj.RefNumber)
                            colSQL = colSQL & ",RefNumber"
                            valSQL = valSQL & ",@RefNumber"
                        End If
                        ' The bracketed [Memo] column name and the @FooMemo placeholder must stay
                        ' at the same position in colSQL and valSQL, which is why both are
                        ' appended in this one block.
                        If obj.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", obj.Memo)
                            colSQL = colSQL & ",[Memo]"
                            valSQL = valSQL & ",@FooMemo"
                        End If
                        If obj.IsTaxIncluded <> "" Then
                            ' The same "True"/"False" rule applies; any other text aborts this
                            ' credit's insert.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(obj.IsTaxIncluded))
                            colSQL = colSQL & ",IsTaxIncluded"
                            valSQL = valSQL & ",@IsTaxIncluded"
                        End If
                        ' Each of the two sales tax code fields is inserted only when non-empty,
                        ' independently of the other.
                        If obj.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", obj.SalesTaxCodeRef_ListID)
                            colSQL = colSQL & ",SalesTaxCodeRef_ListID"
                            valSQL = valSQL & ",@SalesTaxCodeRef_ListID"
                        End If
                        If obj.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", obj.SalesTaxCodeRef_FullName)
                            colSQL = colSQL & ",SalesTaxCodeRef_FullName"
                            valSQL = valSQL & ",@SalesTaxCodeRef_FullName"
                        End If
                        If obj.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", obj.ExternalGUID)
                            colSQL = colSQL & ",ExternalGUID"
                            valSQL = valSQL & ",@ExternalGUID"
                        End If
                        ' UserData is the last column when present. The refresh, add and modify
                        ' paths in this class copy gUserData onto the first credit before they
                        ' hand the list to SendResponseToDatabase.
                        If obj.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", obj.UserData)
                            colSQL = colSQL & ",UserData"
                            valSQL = valSQL & ",@UserData"
                        End If

                        ' With only TxnID and Amount set, the text becomes "INSERT INTO
                        ' creditcardcredit ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        insertSQL = insertSQL & colSQL & " ) VALUES ( " & valSQL & " )"

                        ' The insert runs on the same connection as the COUNT and the update.
                        ' Nothing in this method opens or closes it.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        '------------------------------------------------------------------------------------------------------
                        .CommandText = insertSQL
                        '------------------------------------------------------------------------------------------------------
                    End With 'commandSQL
                    ' If the server rejects the insert, for example with a constraint violation,
                    ' the SqlException goes to the Catch. gRowsAdded is not incremented and the
                    ' progress event for this credit is not raised.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' This counts one credit added, independent of how many lines it has.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' This reports records written so far against gtotalRecord. A credit that failed
                ' never reaches this line and is not counted.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These lines run only after the parent upsert succeeded. A credit that failed
                ' adds nothing to these totals, though its lines are still sent in the child
                ' passes.
                totalExpenselineretAdded = totalExpenselineretAdded + obj.expenseLineRetList.Count
                ' The counts are read from the credit's lists as they stand. This method never
                ' adds or removes list entries.
                totalItemlineretAdded = totalItemlineretAdded + obj.itemLineRetList.Count
                totalItemgrouplineretAdded = totalItemgrouplineretAdded + obj.itemGroupLineRetList.Count

            Catch ex As Exception
                ' The logged text is the statement built so far, with parameter names but not
                ' their values. The TxnID in the message is what links the entry back to the
                ' source record.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & obj.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)

                ' NewError records the failure under TableNameQB, and the loop then continues with
                ' the next credit.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next obj

        '-------------------------------------------------------------------------------------------
        '-- now populate child tables
        '-------------------------------------------------------------------------------------------
        Dim Counter As Long
        ' The child passes run only when this flag is set, and only after every credit's parent
        ' upsert has been tried. Lines are sent even for a credit whose upsert failed. Each pass
        ' walks the whole list again, and a cancel in any pass returns at once and skips the
        ' passes after it.
        If gSupportSubTablesPopulate = True Then

            ' Child rows are tied to their credit through the PARENT_IDKEY value already set on
            ' each line object. obj.TxnID is used in this pass only for the delete and for the log
            ' text.
            For Each obj As CreditCardCredit In _CreditCardCreditList
                ' The delete and the inserts both happen only inside this branch. A credit that
                ' now has no expense lines keeps whatever expenselineret rows are already stored
                ' for it.
                If obj.expenseLineRetList.Count > 0 Then
                    ' Each credit's expense lines get their own Try, so a failure stops only this
                    ' credit's remaining expense lines and the pass carries on with the next
                    ' credit.
                    Try
                        ' The cancel check sits inside the Count test, so credits without expense
                        ' lines are passed over without looking at gCancel.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' This runs before the inserts so that the lines below replace the stored
                        ' ones. If this call throws, no line of this credit is inserted.
                        DeleteChildRecordFromDB("expenselineret", obj.TxnID)

                        ' ChildTableEvent names the table being filled, and the empty name raised
                        ' after the loop closes it.
                        RaiseEvent ChildTableEvent("ExpenseLineRet")
                        ' The status message is raised once per credit that has expense lines, not
                        ' once per line.
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                        ' Counter restarts for each credit, while the total it is reported against
                        ' spans all credits.
                        Counter = 0
                        For Each subObj As ExpenseLineRet In obj.expenseLineRetList
                            ' Counter is 1-based, so the first line raises ChildRecordEvent(1,
                            ' total) and the last raises (n, total) for a credit with n lines.
                            Counter = Counter + 1
                            ' Each expense line is reported against the running total computed in
                            ' the parent loop.
                            RaiseEvent ChildRecordEvent(Counter, totalExpenselineretAdded)

                            ' The lists are cleared per line, so no column from the previous line
                            ' leaks into this insert.
                            colSQL = ""
                            valSQL = ""

                            ' The statement text is rebuilt from scratch for every line, so lines
                            ' with different blank fields produce different column lists in the
                            ' same table.
                            insertSQL = "INSERT INTO expenselineret ( "

                            commandSQL = New SqlCommand
                            With commandSQL

                                '-- clear any existing parameters
                                .Parameters.Clear()


                                ' TxnLineID leads the column list without a comma. The lines below
                                ' all add a comma prefix.
                                If subObj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", subObj.TxnLineID)
                                    colSQL = colSQL & "TxnLineID"
                                    valSQL = valSQL & "@TxnLineID"
                                End If
                                If subObj.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", subObj.AccountRef_ListID)
                                    colSQL = colSQL & ",AccountRef_ListID"
                                    valSQL = valSQL & ",@AccountRef_ListID"
                                End If
                                ' The ListID and the FullName of each reference are separate
                                ' checks, so a line may carry one without the other.
                                If subObj.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", subObj.AccountRef_FullName)
                                    colSQL = colSQL & ",AccountRef_FullName"
                                    valSQL = valSQL & ",@AccountRef_FullName"
                                End If
                                If subObj.Amount <> "" Then
                                    ' The Amount text follows the same culture rules as the
                                    ' parent. Bad text throws and stops this credit's remaining
                                    ' expense lines.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subObj.Amount))
                                    colSQL = colSQL & ",Amount"
                                    valSQL = valSQL & ",@Amount"
                                End If
                                If subObj.Memo <> "" Then
                                    ' The [Memo] column is fed by the @FooMemo parameter, as in
                                    ' the parent table.
                                    .Parameters.AddWithValue("@FooMemo", subObj.Memo)
                                    colSQL = colSQL & ",[Memo]"
                                    valSQL = valSQL & ",@FooMemo"
                                End If
                                ' The customer, class, sales tax, sales rep and custom fields all
                                ' follow the write-only-when-non-empty rule. None of them is ever
                                ' sent as NULL into this table.
                                If subObj.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", subObj.CustomerRef_ListID)
                                    colSQL = colSQL & ",CustomerRef_ListID"
                                    valSQL = valSQL & ",@CustomerRef_ListID"
                                End If
                                If subObj.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", subObj.CustomerRef_FullName)
                                    colSQL = colSQL & ",CustomerRef_FullName"
                                    valSQL = valSQL & ",@CustomerRef_FullName"
                                End If
                                If subObj.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", subObj.ClassRef_ListID)
                                    colSQL = colSQL & ",ClassRef_ListID"
                                    valSQL = valSQL & ",@ClassRef_ListID"
                                End If
                                If subObj.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", subObj.ClassRef_FullName)
                                    colSQL = colSQL & ",ClassRef_FullName"
                                    valSQL = valSQL & ",@ClassRef_FullName"
                                End If
                                If subObj.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", subObj.SalesTaxCodeRef_ListID)
                                    colSQL = colSQL & ",SalesTaxCodeRef_ListID"
                                    valSQL = valSQL & ",@SalesTaxCodeRef_ListID"
                                End If
                                If subObj.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", subObj.SalesTaxCodeRef_FullName)
                                    colSQL = colSQL & ",SalesTaxCodeRef_FullName"
                                    valSQL = valSQL & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored as the text received. This code does
                                ' not check it against a set of allowed values.
                                If subObj.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", subObj.BillableStatus)
                                    colSQL = colSQL & ",BillableStatus"
                                    valSQL = valSQL & ",@BillableStatus"
                                End If
                                If subObj.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", subObj.SalesRepRef_ListID)
                                    colSQL = colSQL & ",SalesRepRef_ListID"
                                    valSQL = valSQL & ",@SalesRepRef_ListID"
                                End If
                                If subObj.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", subObj.SalesRepRef_FullName)
                                    colSQL = colSQL & ",SalesRepRef_FullName"
                                    valSQL = valSQL & ",@SalesRepRef_FullName"
                                End If
                                ' CustomField1 through CustomField15 each add their own column and
                                ' placeholder. A further custom field would need its own block
                                ' that appends to colSQL and valSQL together.
                                If subObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", subObj.CustomField1)
                                    colSQL = colSQL & ",CustomField1"
                                    valSQL = valSQL & ",@CustomField1"
                                End If
                                If subObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", subObj.CustomField2)
                                    colSQL = colSQL & ",CustomField2"
                                    valSQL = valSQL & ",@CustomField2"
                                End If
                                If subObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", subObj.CustomField3)
                                    colSQL = colSQL & ",CustomField3"
                                    valSQL = valSQL & ",@CustomField3"
                                End If
                                If subObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", subObj.CustomField4)
                                    colSQL = colSQL & ",CustomField4"
                                    valSQL = valSQL & ",@CustomField4"
                                End If
                                If subObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", subObj.CustomField5)
                                    colSQL = colSQL & ",CustomField5"
                                    valSQL = valSQL & ",@CustomField5"
                                End If
                                If subObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", subObj.CustomField6)
                                    colSQL = colSQL & ",CustomField6"
                                    valSQL = valSQL & ",@CustomField6"
                                End If
                                If subObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", subObj.CustomField7)
                                    colSQL = colSQL & ",CustomField7"
                                    valSQL = valSQL & ",@CustomField7"
                                End If
                                If subObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", subObj.CustomField8)
                                    colSQL = colSQL & ",CustomField8"
                                    valSQL = valSQL & ",@CustomField8"
                                End If
                                If subObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", subObj.CustomField9)
                                    colSQL = colSQL & ",CustomField9"
                                    valSQL = valSQL & ",@CustomField9"
                                End If
                                ' @CustomField10 and @CustomField1 are different parameters. SQL
                                ' Server reads the whole identifier, so the shared prefix causes
                                ' no clash.
                                If subObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", subObj.CustomField10)
                                    colSQL = colSQL & ",CustomField10"
                                    valSQL = valSQL & ",@CustomField10"
                                End If
                                If subObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", subObj.CustomField11)
                                    colSQL = colSQL & ",CustomField11"
                                    valSQL = valSQL & ",@CustomField11"
                                End If
                                If subObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", subObj.CustomField12)
                                    colSQL = colSQL & ",CustomField12"
                                    valSQL = valSQL & ",@CustomField12"
                                End If
                                If subObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", subObj.CustomField13)
                                    colSQL = colSQL & ",CustomField13"
                                    valSQL = valSQL & ",@CustomField13"
                                End If
                                If subObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", subObj.CustomField14)
                                    colSQL = colSQL & ",CustomField14"
                                    valSQL = valSQL & ",@CustomField14"
                                End If
                                ' The last custom field follows the same optional pattern. With
                                ' all fifteen blank, none of their columns appear in the insert.
                                If subObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", subObj.CustomField15)
                                    colSQL = colSQL & ",CustomField15"
                                    valSQL = valSQL & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is written only when non-empty. A blank value
                                ' leaves the column to whatever the table supplies.
                                If subObj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subObj.PARENT_IDKEY)
                                    colSQL = colSQL & ",PARENT_IDKEY"
                                    valSQL = valSQL & ",@PARENT_IDKEY"
                                End If
                                ' The value -1 marks an unset sequence number, which is left out.
                                ' Any other value is sent as text through ToString, so SeqNum 3
                                ' goes as "3" and SQL Server converts it to the column's type on
                                ' insert.
                                If subObj.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", subObj.SeqNum.ToString)
                                    colSQL = colSQL & ",SeqNum"
                                    valSQL = valSQL & ",@SeqNum"
                                End If
                                ' Example: a line with TxnLineID, Amount and SeqNum 2 gives
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )" with @SeqNum bound to "2".
                                insertSQL = insertSQL & colSQL & " ) VALUES ( " & valSQL & " )"

                                ' The connection is set after the parameters are added. That order
                                ' is allowed because nothing reaches the server until
                                ' ExecuteNonQuery.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                '------------------------------------------------------------------------------------------------------
                                .CommandText = insertSQL
                                '------------------------------------------------------------------------------------------------------
                            End With 'commandSQL

                            ' Each line is its own command and its own round trip to the server.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next subObj

                        ' The empty table name marks the end of this credit's expense lines.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged statement is the text of the line that failed. It shows which
                        ' column set was being inserted, but not the values, which stay in the
                        ' parameters.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & obj.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)

                        ' The error is recorded with an empty ID argument, whereas the QuickBooks
                        ' request paths in this class pass gIDKEYUpdating.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If '---that if is needed for this module
            Next obj
            ' The item line pass follows the same delete-then-insert pattern per credit, with
            ' linked transaction and group parent columns added.
            For Each obj As CreditCardCredit In _CreditCardCreditList
                ' As in the expense pass, a credit with no item lines keeps its stored itemlineret
                ' rows.
                If obj.itemLineRetList.Count > 0 Then
                    ' Item lines get a separate Try for each credit, independent of how the
                    ' expense pass went for the same credit.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The item pass runs before the group pass, whose nested lines are also
                        ' written to itemlineret.
                        DeleteChildRecordFromDB("itemlineret", obj.TxnID)

                        ' "ItemLineRet" is only the event argument shown to listeners. It does not
                        ' have to match the letter case of the SQL table name.
                        RaiseEvent ChildTableEvent("ItemLineRet")
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                        ' Counter runs 1 to n within each credit, while the denominator covers the
                        ' direct item lines of all credits.
                        Counter = 0
                        For Each subObj As ItemLineRet In obj.itemLineRetList
                            Counter = Counter + 1
                            ' Item line progress uses totalItemlineretAdded as its denominator.
                            RaiseEvent ChildRecordEvent(Counter, totalItemlineretAdded)

                            colSQL = ""
                            valSQL = ""

                            insertSQL = "INSERT INTO itemlineret ( "

                            commandSQL = New SqlCommand
                            With commandSQL

                                '-- clear any existing parameters
                                .Parameters.Clear()


                                ' TxnLineID leads the item column list without a comma, mirroring
                                ' the expense table.
                                If subObj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", subObj.TxnLineID)
                                    colSQL = colSQL & "TxnLineID"
                                    valSQL = valSQL & "@TxnLineID"
                                End If
                                ' The item reference columns are optional like the others. A line
                                ' may be inserted with neither of them set.
                                If subObj.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", subObj.ItemRef_ListID)
                                    colSQL = colSQL & ",ItemRef_ListID"
                                    valSQL = valSQL & ",@ItemRef_ListID"
                                End If
                                If subObj.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", subObj.ItemRef_FullName)
                                    colSQL = colSQL & ",ItemRef_FullName"
                                    valSQL = valSQL & ",@ItemRef_FullName"
                                End If
                                If subObj.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", subObj.SalesRepRef_ListID)
                                    colSQL = colSQL & ",SalesRepRef_ListID"
                                    valSQL = valSQL & ",@SalesRepRef_ListID"
                                End If
                                If subObj.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", subObj.SalesRepRef_FullName)
                                    colSQL = colSQL & ",SalesRepRef_FullName"
                                    valSQL = valSQL & ",@SalesRepRef_FullName"
                                End If
                                ' Inventory site and site location references are written only
                                ' when the line has them. Lines without site data leave those
                                ' columns out.
                                If subObj.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", subObj.InvSiteRef_ListID)
                                    colSQL = colSQL & ",InvSiteRef_ListID"
                                    valSQL = valSQL & ",@InvSiteRef_ListID"
                                End If
                                If subObj.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", subObj.InvSiteRef_FullName)
                                    colSQL = colSQL & ",InvSiteRef_FullName"
                                    valSQL = valSQL & ",@InvSiteRef_FullName"
                                End If
                                If subObj.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", subObj.InvSiteLocRef_ListID)
                                    colSQL = colSQL & ",InvSiteLocRef_ListID"
                                    valSQL = valSQL & ",@InvSiteLocRef_ListID"
                                End If
                                If subObj.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", subObj.InvSiteLocRef_FullName)
                                    colSQL = colSQL & ",InvSiteLocRef_FullName"
                                    valSQL = valSQL & ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are text columns, filled only when
                                ' present on the line.
                                If subObj.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", subObj.SerialNumber)
                                    colSQL = colSQL & ",SerialNumber"
                                    valSQL = valSQL & ",@SerialNumber"
                                End If
                                If subObj.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", subObj.LotNumber)
                                    colSQL = colSQL & ",LotNumber"
                                    valSQL = valSQL & ",@LotNumber"
                                End If
                                If subObj.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the column must stay
                                    ' bracket-quoted. Its value comes from @FooDesc.
                                    .Parameters.AddWithValue("@FooDesc", subObj.Desc)
                                    colSQL = colSQL & ",[Desc]"
                                    valSQL = valSQL & ",@FooDesc"
                                End If
                                If subObj.Quantity <> "" Then
                                    ' Quantity goes through Convert.ToDecimal with the current
                                    ' culture; text it cannot read aborts this credit's remaining
                                    ' item lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(subObj.Quantity))
                                    colSQL = colSQL & ",Quantity"
                                    valSQL = valSQL & ",@Quantity"
                                End If
                                ' UnitOfMeasure is passed as text, with no conversion or check.
                                If subObj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", subObj.UnitOfMeasure)
                                    colSQL = colSQL & ",UnitOfMeasure"
                                    valSQL = valSQL & ",@UnitOfMeasure"
                                End If
                                If subObj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", subObj.OverrideUOMSetRef_ListID)
                                    colSQL = colSQL & ",OverrideUOMSetRef_ListID"
                                    valSQL = valSQL & ",@OverrideUOMSetRef_ListID"
                                End If
                                If subObj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", subObj.OverrideUOMSetRef_FullName)
                                    colSQL = colSQL & ",OverrideUOMSetRef_FullName"
                                    valSQL = valSQL & ",@OverrideUOMSetRef_FullName"
                                End If
                                If subObj.Cost <> "" Then
                                    ' Cost follows the same decimal parsing rule as Quantity.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(subObj.Cost))
                                    colSQL = colSQL & ",Cost"
                                    valSQL = valSQL & ",@Cost"
                                End If
                                ' Amount uses Convert.ToDecimal like Quantity and Cost. A blank
                                ' Amount is left out of the statement instead of being written as
                                ' zero.
                                If subObj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(subObj.Amount))
                                    colSQL = colSQL & ",Amount"
                                    valSQL = valSQL & ",@Amount"
                                End If
                                ' The customer and class references follow the same optional rule
                                ' as in expense lines.
                                If subObj.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", subObj.CustomerRef_ListID)
                                    colSQL = colSQL & ",CustomerRef_ListID"
                                    valSQL = valSQL & ",@CustomerRef_ListID"
                                End If
                                If subObj.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", subObj.CustomerRef_FullName)
                                    colSQL = colSQL & ",CustomerRef_FullName"
                                    valSQL = valSQL & ",@CustomerRef_FullName"
                                End If
                                If subObj.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", subObj.ClassRef_ListID)
                                    colSQL = colSQL & ",ClassRef_ListID"
                                    valSQL = valSQL & ",@ClassRef_ListID"
                                End If
                                If subObj.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", subObj.ClassRef_FullName)
                                    colSQL = colSQL & ",ClassRef_FullName"
                                    valSQL = valSQL & ",@ClassRef_FullName"
                                End If
                                If subObj.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", subObj.SalesTaxCodeRef_ListID)
                                    colSQL = colSQL & ",SalesTaxCodeRef_ListID"
                                    valSQL = valSQL & ",@SalesTaxCodeRef_ListID"
                                End If
                                If subObj.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", subObj.SalesTaxCodeRef_FullName)
                                    colSQL = colSQL & ",SalesTaxCodeRef_FullName"
                                    valSQL = valSQL & ",@SalesTaxCodeRef_FullName"
                                End If
                                If subObj.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", subObj.BillableStatus)
                                    colSQL = colSQL & ",BillableStatus"
                                    valSQL = valSQL & ",@BillableStatus"
                                End If
                                ' The linked transaction keys are written only when present. A
                                ' line without them leaves those columns unset.
                                If subObj.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", subObj.LinkedTxnID)
                                    colSQL = colSQL & ",LinkedTxnID"
                                    valSQL = valSQL & ",@LinkedTxnID"
                                End If
                                If subObj.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", subObj.LinkedTxnLineID)
                                    colSQL = colSQL & ",LinkedTxnLineID"
                                    valSQL = valSQL & ",@LinkedTxnLineID"
                                End If
                                ' Item lines carry the same fifteen optional custom fields as
                                ' expense lines, each with its own column and placeholder.
                                If subObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", subObj.CustomField1)
                                    colSQL = colSQL & ",CustomField1"
                                    valSQL = valSQL & ",@CustomField1"
                                End If
                                If subObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", subObj.CustomField2)
                                    colSQL = colSQL & ",CustomField2"
                                    valSQL = valSQL & ",@CustomField2"
                                End If
                                If subObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", subObj.CustomField3)
                                    colSQL = colSQL & ",CustomField3"
                                    valSQL = valSQL & ",@CustomField3"
                                End If
                                If subObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", subObj.CustomField4)
                                    colSQL = colSQL & ",CustomField4"
                                    valSQL = valSQL & ",@CustomField4"
                                End If
                                If subObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", subObj.CustomField5)
                                    colSQL = colSQL & ",CustomField5"
                                    valSQL = valSQL & ",@CustomField5"
                                End If
                                If subObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", subObj.CustomField6)
                                    colSQL = colSQL & ",CustomField6"
                                    valSQL = valSQL & ",@CustomField6"
                                End If
                                If subObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", subObj.CustomField7)
                                    colSQL = colSQL & ",CustomField7"
                                    valSQL = valSQL & ",@CustomField7"
                                End If
                                If subObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", subObj.CustomField8)
                                    colSQL = colSQL & ",CustomField8"
                                    valSQL = valSQL & ",@CustomField8"
                                End If
                                If subObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", subObj.CustomField9)
                                    colSQL = colSQL & ",CustomField9"
                                    valSQL = valSQL & ",@CustomField9"
                                End If
                                If subObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", subObj.CustomField10)
                                    colSQL = colSQL & ",CustomField10"
                                    valSQL = valSQL & ",@CustomField10"
                                End If
                                If subObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", subObj.CustomField11)
                                    colSQL = colSQL & ",CustomField11"
                                    valSQL = valSQL & ",@CustomField11"
                                End If
                                If subObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", subObj.CustomField12)
                                    colSQL = colSQL & ",CustomField12"
                                    valSQL = valSQL & ",@CustomField12"
                                End If
                                If subObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", subObj.CustomField13)
                                    colSQL = colSQL & ",CustomField13"
                                    valSQL = valSQL & ",@CustomField13"
                                End If
                                If subObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", subObj.CustomField14)
                                    colSQL = colSQL & ",CustomField14"
                                    valSQL = valSQL & ",@CustomField14"
                                End If
                                If subObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", subObj.CustomField15)
                                    colSQL = colSQL & ",CustomField15"
                                    valSQL = valSQL & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is taken from the line object as it stands. It is
                                ' left out when blank, and this code does not derive it from the
                                ' credit.
                                If subObj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subObj.PARENT_IDKEY)
                                    colSQL = colSQL & ",PARENT_IDKEY"
                                    valSQL = valSQL & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when non-empty.
                                If subObj.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", subObj.GroupPARENT_IDKEY)
                                    colSQL = colSQL & ",GroupPARENT_IDKEY"
                                    valSQL = valSQL & ",@GroupPARENT_IDKEY"
                                End If
                                If subObj.SeqNum <> -1 Then
                                    ' The -1 rule and the text conversion are the same as for
                                    ' expense lines.
                                    .Parameters.AddWithValue("@SeqNum", subObj.SeqNum.ToString)
                                    colSQL = colSQL & ",SeqNum"
                                    valSQL = valSQL & ",@SeqNum"
                                End If
                                ' Example: a line with TxnLineID, ItemRef_ListID and Quantity 2
                                ' gives "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity )", with @Quantity bound as
                                ' the decimal 2.
                                insertSQL = insertSQL & colSQL & " ) VALUES ( " & valSQL & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                '------------------------------------------------------------------------------------------------------
                                .CommandText = insertSQL
                                '------------------------------------------------------------------------------------------------------
                            End With 'commandSQL

                            ' A failure here leaves this credit's earlier item lines inserted and
                            ' skips the rest.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next subObj

                        ' This end-of-table event is raised only when every item line of the
                        ' credit was inserted. A failure jumps to the Catch and skips it.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' As in the expense pass, the failure is logged under the credit's TxnID,
                        ' and the loop moves on to the next credit's item lines.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & obj.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)

                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If '---that if is needed for this module
            Next obj
            ' The group pass writes each group row and then the item lines nested under it.
            For Each obj As CreditCardCredit In _CreditCardCreditList
                ' A credit with no group lines keeps its stored itemgrouplineret rows.
                If obj.itemGroupLineRetList.Count > 0 Then
                    Try
                        ' The cancel check runs once per credit with groups, not per group or per
                        ' nested line. A cancel set partway through a credit takes effect at the
                        ' next credit that has groups.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' The group rows for this credit are deleted once, before any group row is
                        ' inserted.
                        DeleteChildRecordFromDB("itemgrouplineret", obj.TxnID)

                        ' "ItemGroupLine" is only the label passed to listeners. It does not have
                        ' to match the SQL table name.
                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                        ' Counter counts group rows only. With two groups of three nested lines
                        ' each, it reaches 2, not 8.
                        Counter = 0
                        For Each subObj As ItemGroupLineRet In obj.itemGroupLineRetList
                            Counter = Counter + 1
                            ' Group progress uses totalItemgrouplineretAdded, which counts group
                            ' lines only and not their nested lines.
                            RaiseEvent ChildRecordEvent(Counter, totalItemgrouplineretAdded)

                            colSQL = ""
                            valSQL = ""

                            ' Group rows have their own column set: no serial, lot, cost or linked
                            ' transaction columns, but a TotalAmount column.
                            insertSQL = "INSERT INTO itemgrouplineret ( "

                            commandSQL = New SqlCommand
                            With commandSQL

                                '-- clear any existing parameters
                                .Parameters.Clear()


                                ' TxnLineID leads the column list, and it is also the key used
                                ' below for the nested lines.
                                If subObj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", subObj.TxnLineID)
                                    colSQL = colSQL & "TxnLineID"
                                    valSQL = valSQL & "@TxnLineID"
                                End If
                                If subObj.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", subObj.ItemRef_ListID)
                                    colSQL = colSQL & ",ItemRef_ListID"
                                    valSQL = valSQL & ",@ItemRef_ListID"
                                End If
                                If subObj.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", subObj.ItemRef_FullName)
                                    colSQL = colSQL & ",ItemRef_FullName"
                                    valSQL = valSQL & ",@ItemRef_FullName"
                                End If
                                ' ItemGroupRef names the group item and is written separately from
                                ' the ItemRef columns, which this insert also offers.
                                If subObj.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", subObj.ItemGroupRef_ListID)
                                    colSQL = colSQL & ",ItemGroupRef_ListID"
                                    valSQL = valSQL & ",@ItemGroupRef_ListID"
                                End If
                                If subObj.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", subObj.ItemGroupRef_FullName)
                                    colSQL = colSQL & ",ItemGroupRef_FullName"
                                    valSQL = valSQL & ",@ItemGroupRef_FullName"
                                End If
                                ' Desc uses the bracketed [Desc] column and the @FooDesc
                                ' placeholder, as in item lines.
                                If subObj.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", subObj.Desc)
                                    colSQL = colSQL & ",[Desc]"
                                    valSQL = valSQL & ",@FooDesc"
                                End If
                                ' A group quantity that cannot be parsed aborts this credit's
                                ' group pass before the group row, or any nested line of that
                                ' group, is sent.
                                If subObj.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(subObj.Quantity))
                                    colSQL = colSQL & ",Quantity"
                                    valSQL = valSQL & ",@Quantity"
                                End If
                                If subObj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", subObj.UnitOfMeasure)
                                    colSQL = colSQL & ",UnitOfMeasure"
                                    valSQL = valSQL & ",@UnitOfMeasure"
                                End If
                                If subObj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", subObj.OverrideUOMSetRef_ListID)
                                    colSQL = colSQL & ",OverrideUOMSetRef_ListID"
                                    valSQL = valSQL & ",@OverrideUOMSetRef_ListID"
                                End If
                                If subObj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", subObj.OverrideUOMSetRef_FullName)
                                    colSQL = colSQL & ",OverrideUOMSetRef_FullName"
                                    valSQL = valSQL & ",@OverrideUOMSetRef_FullName"
                                End If
                                If subObj.TotalAmount <> "" Then
                                    ' TotalAmount is parsed with the current culture like every
                                    ' other decimal field.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(subObj.TotalAmount))
                                    colSQL = colSQL & ",TotalAmount"
                                    valSQL = valSQL & ",@TotalAmount"
                                End If
                                ' Group rows carry the same fifteen optional custom fields as the
                                ' line tables.
                                If subObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", subObj.CustomField1)
                                    colSQL = colSQL & ",CustomField1"
                                    valSQL = valSQL & ",@CustomField1"
                                End If
                                If subObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", subObj.CustomField2)
                                    colSQL = colSQL & ",CustomField2"
                                    valSQL = valSQL & ",@CustomField2"
                                End If
                                If subObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", subObj.CustomField3)
                                    colSQL = colSQL & ",CustomField3"
                                    valSQL = valSQL & ",@CustomField3"
                                End If
                                If subObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", subObj.CustomField4)
                                    colSQL = colSQL & ",CustomField4"
                                    valSQL = valSQL & ",@CustomField4"
                                End If
                                If subObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", subObj.CustomField5)
                                    colSQL = colSQL & ",CustomField5"
                                    valSQL = valSQL & ",@CustomField5"
                                End If
                                If subObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", subObj.CustomField6)
                                    colSQL = colSQL & ",CustomField6"
                                    valSQL = valSQL & ",@CustomField6"
                                End If
                                If subObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", subObj.CustomField7)
                                    colSQL = colSQL & ",CustomField7"
                                    valSQL = valSQL & ",@CustomField7"
                                End If
                                If subObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", subObj.CustomField8)
                                    colSQL = colSQL & ",CustomField8"
                                    valSQL = valSQL & ",@CustomField8"
                                End If
                                If subObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", subObj.CustomField9)
                                    colSQL = colSQL & ",CustomField9"
                                    valSQL = valSQL & ",@CustomField9"
                                End If
                                If subObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", subObj.CustomField10)
                                    colSQL = colSQL & ",CustomField10"
                                    valSQL = valSQL & ",@CustomField10"
                                End If
                                If subObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", subObj.CustomField11)
                                    colSQL = colSQL & ",CustomField11"
                                    valSQL = valSQL & ",@CustomField11"
                                End If
                                If subObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", subObj.CustomField12)
                                    colSQL = colSQL & ",CustomField12"
                                    valSQL = valSQL & ",@CustomField12"
                                End If
                                If subObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", subObj.CustomField13)
                                    colSQL = colSQL & ",CustomField13"
                                    valSQL = valSQL & ",@CustomField13"
                                End If
                                If subObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", subObj.CustomField14)
                                    colSQL = colSQL & ",CustomField14"
                                    valSQL = valSQL & ",@CustomField14"
                                End If
                                If subObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", subObj.CustomField15)
                                    colSQL = colSQL & ",CustomField15"
                                    valSQL = valSQL & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY ties the group row to its credit when it is set.
                                ' This insert has no GroupPARENT_IDKEY column for group rows.
                                If subObj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", subObj.PARENT_IDKEY)
                                    colSQL = colSQL & ",PARENT_IDKEY"
                                    valSQL = valSQL & ",@PARENT_IDKEY"
                                End If
                                If subObj.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", subObj.SeqNum.ToString)
                                    colSQL = colSQL & ",SeqNum"
                                    valSQL = valSQL & ",@SeqNum"
                                End If
                                ' Example: a group with TxnLineID and TotalAmount gives "INSERT
                                ' INTO itemgrouplineret ( TxnLineID,TotalAmount ) VALUES (
                                ' @TxnLineID,@TotalAmount )".
                                insertSQL = insertSQL & colSQL & " ) VALUES ( " & valSQL & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                '------------------------------------------------------------------------------------------------------
                                .CommandText = insertSQL
                                '------------------------------------------------------------------------------------------------------
                            End With 'commandSQL

                            ' The group row is inserted before its nested lines are deleted and
                            ' rewritten. A nested line that fails therefore still leaves this
                            ' group row, and every earlier row of this credit, in the table.
                            commandSQL.ExecuteNonQuery()
                            ' The group command is disposed before the nested commands are built.
                            ' commandSQL is then reassigned for each nested line.
                            commandSQL.Dispose()

                            ' Nested item lines of this group go into itemlineret, the same table
                            ' the item pass filled. This delete is called with the group line's
                            ' TxnLineID rather than the credit's TxnID.
                            DeleteChildRecordFromDB("itemlineret", subObj.TxnLineID)

                            ' Nested lines raise no ChildRecordEvent, so progress in this pass
                            ' counts group lines only.
                            For Each lineitem As ItemLineRet In subObj.itemLineRetList
                                ' colSQL and valSQL are cleared for each nested line, discarding
                                ' the group row's lists built just above.
                                colSQL = ""
                                valSQL = ""

                                ' insertSQL is reused here, so the log in the Catch below shows
                                ' the last statement tried, whether it was a group row or a nested
                                ' line.
                                insertSQL = "INSERT INTO itemlineret ( "

                                commandSQL = New SqlCommand
                                With commandSQL

                                    '-- clear any existing parameters
                                    .Parameters.Clear()


                                    ' Nested lines use the same column set as direct item lines,
                                    ' so both kinds read the same in itemlineret.
                                    If lineitem.TxnLineID <> "" Then
                                        ' A nested line's TxnLineID is its own ID, not the
                                        ' group's, and it leads the column list in the same way as
                                        ' for direct item lines.
                                        .Parameters.AddWithValue("@TxnLineID", lineitem.TxnLineID)
                                        colSQL = colSQL & "TxnLineID"
                                        valSQL = valSQL & "@TxnLineID"
                                    End If
                                    If lineitem.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", lineitem.ItemRef_ListID)
                                        colSQL = colSQL & ",ItemRef_ListID"
                                        valSQL = valSQL & ",@ItemRef_ListID"
                                    End If
                                    If lineitem.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", lineitem.ItemRef_FullName)
                                        colSQL = colSQL & ",ItemRef_FullName"
                                        valSQL = valSQL & ",@ItemRef_FullName"
                                    End If
                                    If lineitem.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", lineitem.SalesRepRef_ListID)
                                        colSQL = colSQL & ",SalesRepRef_ListID"
                                        valSQL = valSQL & ",@SalesRepRef_ListID"
                                    End If
                                    If lineitem.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", lineitem.SalesRepRef_FullName)
                                        colSQL = colSQL & ",SalesRepRef_FullName"
                                        valSQL = valSQL & ",@SalesRepRef_FullName"
                                    End If
                                    ' Nested lines can carry their own inventory site and
                                    ' location. Each is written only when present.
                                    If lineitem.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", lineitem.InvSiteRef_ListID)
                                        colSQL = colSQL & ",InvSiteRef_ListID"
                                        valSQL = valSQL & ",@InvSiteRef_ListID"
                                    End If
                                    If lineitem.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", lineitem.InvSiteRef_FullName)
                                        colSQL = colSQL & ",InvSiteRef_FullName"
                                        valSQL = valSQL & ",@InvSiteRef_FullName"
                                    End If
                                    If lineitem.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineitem.InvSiteLocRef_ListID)
                                        colSQL = colSQL & ",InvSiteLocRef_ListID"
                                        valSQL = valSQL & ",@InvSiteLocRef_ListID"
                                    End If
                                    If lineitem.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineitem.InvSiteLocRef_FullName)
                                        colSQL = colSQL & ",InvSiteLocRef_FullName"
                                        valSQL = valSQL & ",@InvSiteLocRef_FullName"
                                    End If
                                    If lineitem.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", lineitem.SerialNumber)
                                        colSQL = colSQL & ",SerialNumber"
                                        valSQL = valSQL & ",@SerialNumber"
                                    End If
                                    If lineitem.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", lineitem.LotNumber)
                                        colSQL = colSQL & ",LotNumber"
                                        valSQL = valSQL & ",@LotNumber"
                                    End If
                                    If lineitem.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", lineitem.Desc)
                                        colSQL = colSQL & ",[Desc]"
                                        valSQL = valSQL & ",@FooDesc"
                                    End If
                                    If lineitem.Quantity <> "" Then
                                        ' The Quantity parse rules apply here too; a failure stops
                                        ' this group and the rest of this credit's groups.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lineitem.Quantity))
                                        colSQL = colSQL & ",Quantity"
                                        valSQL = valSQL & ",@Quantity"
                                    End If
                                    If lineitem.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", lineitem.UnitOfMeasure)
                                        colSQL = colSQL & ",UnitOfMeasure"
                                        valSQL = valSQL & ",@UnitOfMeasure"
                                    End If
                                    If lineitem.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lineitem.OverrideUOMSetRef_ListID)
                                        colSQL = colSQL & ",OverrideUOMSetRef_ListID"
                                        valSQL = valSQL & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If lineitem.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lineitem.OverrideUOMSetRef_FullName)
                                        colSQL = colSQL & ",OverrideUOMSetRef_FullName"
                                        valSQL = valSQL & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' Cost and Amount on nested lines use the same decimal parsing
                                    ' as on direct item lines. Either one can abort the rest of
                                    ' this credit's groups.
                                    If lineitem.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(lineitem.Cost))
                                        colSQL = colSQL & ",Cost"
                                        valSQL = valSQL & ",@Cost"
                                    End If
                                    If lineitem.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lineitem.Amount))
                                        colSQL = colSQL & ",Amount"
                                        valSQL = valSQL & ",@Amount"
                                    End If
                                    If lineitem.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", lineitem.CustomerRef_ListID)
                                        colSQL = colSQL & ",CustomerRef_ListID"
                                        valSQL = valSQL & ",@CustomerRef_ListID"
                                    End If
                                    If lineitem.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", lineitem.CustomerRef_FullName)
                                        colSQL = colSQL & ",CustomerRef_FullName"
                                        valSQL = valSQL & ",@CustomerRef_FullName"
                                    End If
                                    If lineitem.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", lineitem.ClassRef_ListID)
                                        colSQL = colSQL & ",ClassRef_ListID"
                                        valSQL = valSQL & ",@ClassRef_ListID"
                                    End If
                                    If lineitem.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", lineitem.ClassRef_FullName)
                                        colSQL = colSQL & ",ClassRef_FullName"
                                        valSQL = valSQL & ",@ClassRef_FullName"
                                    End If
                                    If lineitem.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lineitem.SalesTaxCodeRef_ListID)
                                        colSQL = colSQL & ",SalesTaxCodeRef_ListID"
                                        valSQL = valSQL & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If lineitem.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lineitem.SalesTaxCodeRef_FullName)
                                        colSQL = colSQL & ",SalesTaxCodeRef_FullName"
                                        valSQL = valSQL & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If lineitem.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", lineitem.BillableStatus)
                                        colSQL = colSQL & ",BillableStatus"
                                        valSQL = valSQL & ",@BillableStatus"
                                    End If
                                    ' The linked transaction keys are written for nested lines
                                    ' too, each only when non-empty.
                                    If lineitem.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", lineitem.LinkedTxnID)
                                        colSQL = colSQL & ",LinkedTxnID"
                                        valSQL = valSQL & ",@LinkedTxnID"
                                    End If
                                    If lineitem.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", lineitem.LinkedTxnLineID)
                                        colSQL = colSQL & ",LinkedTxnLineID"
                                        valSQL = valSQL & ",@LinkedTxnLineID"
                                    End If
                                    ' The fifteen custom fields of a nested line follow the same
                                    ' optional pattern as on direct item lines.
                                    If lineitem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", lineitem.CustomField1)
                                        colSQL = colSQL & ",CustomField1"
                                        valSQL = valSQL & ",@CustomField1"
                                    End If
                                    If lineitem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", lineitem.CustomField2)
                                        colSQL = colSQL & ",CustomField2"
                                        valSQL = valSQL & ",@CustomField2"
                                    End If
                                    If lineitem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", lineitem.CustomField3)
                                        colSQL = colSQL & ",CustomField3"
                                        valSQL = valSQL & ",@CustomField3"
                                    End If
                                    If lineitem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", lineitem.CustomField4)
                                        colSQL = colSQL & ",CustomField4"
                                        valSQL = valSQL & ",@CustomField4"
                                    End If
                                    If lineitem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", lineitem.CustomField5)
                                        colSQL = colSQL & ",CustomField5"
                                        valSQL = valSQL & ",@CustomField5"
                                    End If
                                    If lineitem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", lineitem.CustomField6)
                                        colSQL = colSQL & ",CustomField6"
                                        valSQL = valSQL & ",@CustomField6"
                                    End If
                                    If lineitem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", lineitem.CustomField7)
                                        colSQL = colSQL & ",CustomField7"
                                        valSQL = valSQL & ",@CustomField7"
                                    End If
                                    If lineitem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", lineitem.CustomField8)
                                        colSQL = colSQL & ",CustomField8"
                                        valSQL = valSQL & ",@CustomField8"
                                    End If
                                    If lineitem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", lineitem.CustomField9)
                                        colSQL = colSQL & ",CustomField9"
                                        valSQL = valSQL & ",@CustomField9"
                                    End If
                                    If lineitem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", lineitem.CustomField10)
                                        colSQL = colSQL & ",CustomField10"
                                        valSQL = valSQL & ",@CustomField10"
                                    End If
                                    If lineitem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", lineitem.CustomField11)
                                        colSQL = colSQL & ",CustomField11"
                                        valSQL = valSQL & ",@CustomField11"
                                    End If
                                    If lineitem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", lineitem.CustomField12)
                                        colSQL = colSQL & ",CustomField12"
                                        valSQL = valSQL & ",@CustomField12"
                                    End If
                                    If lineitem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", lineitem.CustomField13)
                                        colSQL = colSQL & ",CustomField13"
                                        valSQL = valSQL & ",@CustomField13"
                                    End If
                                    If lineitem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", lineitem.CustomField14)
                                        colSQL = colSQL & ",CustomField14"
                                        valSQL = valSQL & ",@CustomField14"
                                    End If
                                    If lineitem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", lineitem.CustomField15)
                                        colSQL = colSQL & ",CustomField15"
                                        valSQL = valSQL & ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY on a nested line comes from the line's own
                                    ' property. It is not copied from the credit or the group in
                                    ' this code.
                                    If lineitem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", lineitem.PARENT_IDKEY)
                                        colSQL = colSQL & ",PARENT_IDKEY"
                                        valSQL = valSQL & ",@PARENT_IDKEY"
                                    End If
                                    ' The group parent key is written only when set on the nested
                                    ' line.
                                    If lineitem.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", lineitem.GroupPARENT_IDKEY)
                                        colSQL = colSQL & ",GroupPARENT_IDKEY"
                                        valSQL = valSQL & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' The -1 rule and the text conversion are the same as above.
                                    If lineitem.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", lineitem.SeqNum.ToString)
                                        colSQL = colSQL & ",SeqNum"
                                        valSQL = valSQL & ",@SeqNum"
                                    End If
                                    ' Example: a nested line with TxnLineID, ItemRef_ListID and
                                    ' GroupPARENT_IDKEY produces a three-column insert into
                                    ' itemlineret, with the placeholders in the same order.
                                    insertSQL = insertSQL & colSQL & " ) VALUES ( " & valSQL & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    '------------------------------------------------------------------------------------------------------
                                    .CommandText = insertSQL
                                    '------------------------------------------------------------------------------------------------------
                                End With 'commandSQL

                                ' The nested insert runs once per nested line, after that line's
                                ' command text is complete.
                                commandSQL.ExecuteNonQuery()
                                ' Each nested command is disposed right after it runs, and the
                                ' next nested line creates a new one.
                                commandSQL.Dispose()

                            Next

                        Next subObj

                        ' The empty table name marks the end of this credit's group lines.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure in a group row or any of its nested lines abandons the
                        ' remaining group lines of this credit. Rows already written for it stay.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & obj.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)

                        ' Errors in every pass use the same log prefix and the same NewError text,
                        ' so the message alone does not name the child table. The logged insertSQL
                        ' shows which table's statement failed.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If '---that if is needed for this module
            Next obj
        End If '----that if is needed for this module is there is no subtables
    End Sub
#End Region

End Class
