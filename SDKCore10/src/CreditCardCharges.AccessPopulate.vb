' Writes a batch of credit card charge records, and optionally their expense, item and item-group
' lines, into an Access database through OleDb commands on the shared connection oConnAccess. A
' first pass upserts each charge header: a COUNT query on TxnID decides between an UPDATE and an
' INSERT, both built column by column from the fields that hold values. The same pass adds up
' child-line totals for progress reporting. When gSupportSubTablesPopulate is set, three more
' passes over the same list replace each charge's child rows by deleting the old ones through
' DeleteChildRecordFromDB and inserting the current lines, and item-group lines also write their
' own nested item lines. Progress, status and cancellation go through class events and the global
' gCancel flag, and each failing record is logged and passed to NewError while the loop moves on
' to the next record.
Imports System.Data.OleDb

Partial Public Class CreditCardCharges
    ''' <summary>
    ''' Takes charges that are already filled in, with every field held as a string, and writes them
    ''' in list order. The method expects oConnAccess to be open before it is called, because every
    ''' command here runs on it and none of them opens it. Nothing is returned. Results show up only
    ''' through the global counters gRowsAdded and gRowsUpdated, the raised events, and the errors
    ''' passed to NewError and glog. Because each record is written on its own, a cancel or a
    ''' failure leaves the rows written before it in the table.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _creditCardChargeList As List(Of CreditCardCharge))
        ' SQL holds the text of the statement being built and is also copied into the error log,
        ' so whatever it contains when an exception fires is what ends up in the log entry.
        Dim SelectSQL As String = ""
        Dim SQL As String = ""
        ' MySQLPart1 collects the INSERT column names and MySQLPart2 collects the matching
        ' parameter markers. The two strings are built in lockstep, so position n in one always
        ' belongs to position n in the other, and both are reset before each INSERT.
        Dim MySQLPart1 As String = ""
        Dim MySQLPart2 As String = ""
        ' Declared as Object because ExecuteScalar returns a boxed value. The later comparison
        ' with 0 is therefore late-bound instead of a typed integer comparison.
        Dim recordsFound As Object = 0
        ' These three counters add up the child-line counts over the whole batch during the first
        ' pass. The child passes later use them as the denominator in ChildRecordEvent, so each
        ' line is reported against the total for every charge, not just its own.
        Dim expenselinelinecounter As Long = 0
        Dim itemlinelinecounter As Long = 0
        Dim itemgrouplinelinecounter As Long = 0

        ' Each charge gets its own Try block. A conversion or SQL error on one charge is logged
        ' and the loop continues with the next, so one bad record never stops the rest of the
        ' batch.
        For Each rs As CreditCardCharge In _creditCardChargeList
            Try
                ' Raised once per charge instead of once per batch, so listeners receive the same
                ' status text repeatedly as the loop goes on.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")
                ' Cancellation is checked before each charge is touched. Exit Sub leaves at once,
                ' so the charges already written remain written, and no child rows are written for
                ' any charge in this batch.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'If the Caller application uses User Data or an Append parameter was not used,
                'then check if the TxnID is already in the table. If the record is there
                'then update the record else insert a new record.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The lookup runs when user data is supported, when no append parameter was
                    ' given, or when the table already has rows. The VB Or evaluates all three
                    ' flags rather than short-circuiting. When none of the three applies, no query
                    ' is run and the charge takes the INSERT path as long as recordsFound still
                    ' reads 0.
                    SelectSQL = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = @TxnID"
                    ' commandAccess is a class-level field, and it is replaced by a new command
                    ' for every statement in this method. Code that holds on to it between
                    ' statements would see it replaced.
                    commandAccess = New System.Data.OleDb.OleDbCommand(SelectSQL, oConnAccess)
                    ' If(rs.TxnID, "") passes an empty string in place of Nothing, so the
                    ' parameter always carries a string value and never a null reference.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(rs.TxnID, ""))
                    ' ExecuteScalar returns the single COUNT(*) value. Zero sends the charge to
                    ' the INSERT path, and one or more sends it to the UPDATE path.
                    recordsFound = commandAccess.ExecuteScalar
                End If

                ' Any existing row with this TxnID means the charge is updated in place. For
                ' example, a count of 1 chooses UPDATE and a count of 0 chooses INSERT.
                If recordsFound > 0 Then
                    ' The SET list is built field by field. Only TimeCreated is appended without a
                    ' leading comma, and every later field adds its own comma, which is why the
                    ' prefix is cleaned up after the last field.
                    SQL = "UPDATE creditcardcharge Set "
                    ' A new command starts with an empty parameter collection, so the Clear call
                    ' that follows has nothing to remove. The parameters added afterwards match
                    ' only this statement.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated is the one SET entry written without a comma. If it is
                        ' empty, the first field that is present starts with ",", and the Replace
                        ' below removes it. Convert.ToDateTime parses using the current culture,
                        ' and text it cannot read throws into the Catch below.
                        If rs.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rs.TimeCreated))
                            SQL &= "TimeCreated=@TimeCreated"
                        End If
                        ' Like the other date fields, TimeModified changes only when a value is
                        ' present. An empty string leaves the stored timestamp as it is instead of
                        ' clearing it.
                        If rs.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rs.TimeModified))
                            SQL &= ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is stored as the raw string, without conversion, so any
                        ' text is accepted.
                        If rs.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", rs.EditSequence)
                            SQL &= ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse throws on text that is not an integer, or on a value
                        ' outside the Int32 range, for example "3000000000". Either exception
                        ' abandons this charge's update and is logged below.
                        If rs.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(rs.TxnNumber))
                            SQL &= ",TxnNumber=@TxnNumber"
                        End If
                        ' The account reference is always part of the SET list. An empty value is
                        ' written as DBNull, so an update clears a previously stored account
                        ' instead of keeping it. The payee, currency, RefNumber and Memo columns
                        ' follow the same always-write pattern.
                        If rs.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", rs.AccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' Because this column is appended unconditionally, the SET list always
                        ' contains at least one assignment, even when every optional field is
                        ' empty.
                        SQL &= ",AccountRef_ListID=@AccountRef_ListID"
                        If rs.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", rs.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        SQL &= ",AccountRef_FullName=@AccountRef_FullName"
                        ' The payee reference pair follows the always-write rule. Clearing the
                        ' payee on the source record clears it in the table on the next update.
                        If rs.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", rs.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        SQL &= ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If rs.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", rs.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        SQL &= ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        ' TxnDate is converted to a DateTime so the column receives a date value.
                        ' A string such as "2021-13-40" fails the conversion and sends the charge
                        ' to the Catch block.
                        If rs.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(rs.TxnDate))
                            SQL &= ",TxnDate=@TxnDate"
                        End If
                        ' The amount is parsed with Convert.ToDecimal under the current culture,
                        ' so "12.50" becomes 12.50D where the period is the decimal separator. A
                        ' culture that uses a comma as the decimal separator reads the same text
                        ' differently.
                        If rs.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(rs.Amount))
                            SQL &= ",Amount=@Amount"
                        End If
                        ' Currency references are nulled when empty, unlike ExchangeRate and
                        ' AmountInHomeCurrency just below. Those two are only touched when
                        ' present, so an emptied rate keeps its old stored value.
                        If rs.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", rs.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        SQL &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If rs.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", rs.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        SQL &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If rs.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(rs.ExchangeRate))
                            SQL &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If rs.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(rs.AmountInHomeCurrency))
                            SQL &= ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber is always written. An empty reference number is stored as
                        ' DBNull rather than as an empty string.
                        If rs.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", rs.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        SQL &= ",RefNumber=@RefNumber"
                        ' OleDb binds parameters by their position in the text, not by their
                        ' names. The name @FooMemo therefore only has to be unique here, and what
                        ' matters is that the parameters are added in the same order as their
                        ' markers appear in SQL.
                        If rs.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", rs.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is an Access SQL keyword, so the column name is wrapped in square
                        ' brackets to be read as an identifier.
                        SQL &= ",[Memo]=@FooMemo"
                        ' Convert.ToBoolean on a string accepts only "True" or "False" in any
                        ' letter case. Values such as "1" or "yes" throw a FormatException and
                        ' stop this charge's update.
                        If rs.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(rs.IsTaxIncluded))
                            SQL &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' From here to UserData the fields are written only when present. An empty
                        ' sales-tax code, ExternalGUID or UserData leaves the stored column
                        ' unchanged, which differs from the always-written reference fields above.
                        If rs.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", rs.SalesTaxCodeRef_ListID)
                            SQL &= ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If rs.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", rs.SalesTaxCodeRef_FullName)
                            SQL &= ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If rs.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", rs.ExternalGUID)
                            SQL &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData goes into the SET list only when it has a value, so an existing
                        ' stored value survives updates that carry an empty one.
                        If rs.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", rs.UserData)
                            SQL &= ",UserData=@UserData"
                        End If
                        ' Removes the leading comma left when TimeCreated was empty. For example,
                        ' "UPDATE creditcardcharge Set ,TimeModified=@TimeModified,..." becomes
                        ' "UPDATE creditcardcharge Set TimeModified=@TimeModified,...". When
                        ' TimeCreated is present, the text has no ", " directly after Set and
                        ' nothing changes.
                        SQL = SQL.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")
                        ' The TxnID parameter is added last because its marker comes last, in the
                        ' WHERE clause. With positional binding, adding it any earlier would shift
                        ' every value into the wrong column.
                        If rs.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", rs.TxnID)
                            SQL &= " WHERE TxnID=@TxnID"
                        End If
                        ' The connection is attached only after the parameters are added. Only the
                        ' text, type and connection need to be set before ExecuteNonQuery.
                        .Connection = oConnAccess
                        .CommandType = System.Data.CommandType.Text
                        .CommandText = SQL

                    End With
                    ' ExecuteNonQuery runs the finished UPDATE. If it throws, control jumps
                    ' straight to the Catch block, and the disposal and the counter increment that
                    ' follow are skipped.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsUpdated counts only statements that ran without an exception. It
                    ' increases by one even if the statement matched no rows.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'insert a new record

                    MySQLPart1 = ""
                    MySQLPart2 = ""
                    ' The INSERT is assembled in three pieces. This prefix is joined with the
                    ' column list and the marker list after all fields have been checked.
                    SQL = "INSERT INTO creditcardcharge ( "

                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the one column written without a leading comma. Every later
                        ' column adds ",Name", and its marker adds ",@Name", in the same order.
                        If rs.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", rs.TxnID)
                            MySQLPart1 &= "TxnID"
                            MySQLPart2 &= "@TxnID"
                        End If
                        ' The same conversions as in the UPDATE path apply here. A date, number or
                        ' boolean string that cannot be parsed throws before the statement runs,
                        ' so no partial row is inserted.
                        If rs.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rs.TimeCreated))
                            MySQLPart1 &= ",TimeCreated"
                            MySQLPart2 &= ",@TimeCreated"
                        End If
                        If rs.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rs.TimeModified))
                            MySQLPart1 &= ",TimeModified"
                            MySQLPart2 &= ",@TimeModified"
                        End If
                        If rs.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", rs.EditSequence)
                            MySQLPart1 &= ",EditSequence"
                            MySQLPart2 &= ",@EditSequence"
                        End If
                        If rs.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(rs.TxnNumber))
                            MySQLPart1 &= ",TxnNumber"
                            MySQLPart2 &= ",@TxnNumber"
                        End If
                        ' In the INSERT path an empty reference field is left out of the statement
                        ' entirely, rather than being written as DBNull. The column then takes
                        ' whatever default the table defines.
                        If rs.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", rs.AccountRef_ListID)
                            MySQLPart1 &= ",AccountRef_ListID"
                            MySQLPart2 &= ",@AccountRef_ListID"
                        End If
                        If rs.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", rs.AccountRef_FullName)
                            MySQLPart1 &= ",AccountRef_FullName"
                            MySQLPart2 &= ",@AccountRef_FullName"
                        End If
                        If rs.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", rs.PayeeEntityRef_ListID)
                            MySQLPart1 &= ",PayeeEntityRef_ListID"
                            MySQLPart2 &= ",@PayeeEntityRef_ListID"
                        End If
                        If rs.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", rs.PayeeEntityRef_FullName)
                            MySQLPart1 &= ",PayeeEntityRef_FullName"
                            MySQLPart2 &= ",@PayeeEntityRef_FullName"
                        End If
                        If rs.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(rs.TxnDate))
                            MySQLPart1 &= ",TxnDate"
                            MySQLPart2 &= ",@TxnDate"
                        End If
                        If rs.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(rs.Amount))
                            MySQLPart1 &= ",Amount"
                            MySQLPart2 &= ",@Amount"
                        End If
                        If rs.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", rs.CurrencyRef_ListID)
                            MySQLPart1 &= ",CurrencyRef_ListID"
                            MySQLPart2 &= ",@CurrencyRef_ListID"
                        End If
                        If rs.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", rs.CurrencyRef_FullName)
                            MySQLPart1 &= ",CurrencyRef_FullName"
                            MySQLPart2 &= ",@CurrencyRef_FullName"
                        End If
                        If rs.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(rs.ExchangeRate))
                            MySQLPart1 &= ",ExchangeRate"
                            MySQLPart2 &= ",@ExchangeRate"
                        End If
                        If rs.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(rs.AmountInHomeCurrency))
                            MySQLPart1 &= ",AmountInHomeCurrency"
                            MySQLPart2 &= ",@AmountInHomeCurrency"
                        End If
                        If rs.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", rs.RefNumber)
                            MySQLPart1 &= ",RefNumber"
                            MySQLPart2 &= ",@RefNumber"
                        End If
                        ' The column is bracketed for the same keyword reason as in the UPDATE.
                        ' Its @FooMemo marker keeps its position in the list relative to the other
                        ' markers.
                        If rs.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", rs.Memo)
                            MySQLPart1 &= ",[Memo]"
                            MySQLPart2 &= ",@FooMemo"
                        End If
                        If rs.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(rs.IsTaxIncluded))
                            MySQLPart1 &= ",IsTaxIncluded"
                            MySQLPart2 &= ",@IsTaxIncluded"
                        End If
                        If rs.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", rs.SalesTaxCodeRef_ListID)
                            MySQLPart1 &= ",SalesTaxCodeRef_ListID"
                            MySQLPart2 &= ",@SalesTaxCodeRef_ListID"
                        End If
                        If rs.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", rs.SalesTaxCodeRef_FullName)
                            MySQLPart1 &= ",SalesTaxCodeRef_FullName"
                            MySQLPart2 &= ",@SalesTaxCodeRef_FullName"
                        End If
                        If rs.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", rs.ExternalGUID)
                            MySQLPart1 &= ",ExternalGUID"
                            MySQLPart2 &= ",@ExternalGUID"
                        End If
                        If rs.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", rs.UserData)
                            MySQLPart1 &= ",UserData"
                            MySQLPart2 &= ",@UserData"
                        End If
                        ' Joins the pieces into the final statement. For example, with only TxnID
                        ' "X1" and Amount "5" present, the result is "INSERT INTO creditcardcharge
                        ' ( TxnID,Amount ) VALUES ( @TxnID,@Amount )", and the parameters were
                        ' added in that same order.
                        SQL &= MySQLPart1 & " ) VALUES ( " & MySQLPart2 & " )"
                        .Connection = oConnAccess
                        .CommandType = System.Data.CommandType.Text
                        .CommandText = SQL
                    End With
                    ' The INSERT runs on oConnAccess. Any exception, such as a duplicate key or a
                    ' type mismatch, goes to the Catch block, and the row is not counted.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsAdded counts only successful inserts. Together with gRowsUpdated, it
                    ' makes up the processed total reported in the next line.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Reports how many charges have been added or updated so far against gtotalRecord.
                ' For example, after 3 inserts and 2 updates out of 10, the event receives 5 and
                ' 10.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                'Child tables
                expenselinelinecounter = expenselinelinecounter + rs.expenseLineRetList.Count
                ' These additions run only when the header write above succeeded. A charge that
                ' failed still gets its lines written in the child passes, but its lines are not
                ' counted in the totals.
                itemlinelinecounter = itemlinelinecounter + rs.itemLineRetList.Count
                itemgrouplinelinecounter = itemgrouplinelinecounter + rs.itemGroupLineRetList.Count

            Catch ex As Exception
                ' The log entry combines the TxnID, the SQL text built so far and the exception
                ' message. SQL may still hold a statement from an earlier step if the failure
                ' happened before it was reassigned.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" + rs.TxnID + ". " & SQL & " " & ex.Message, gMyName, False)
                ' Records the failure under the table name in TableNameQB, keyed by the charge's
                ' TxnID, so the caller can list which charges failed.
                NewError(TableNameQB, "Populating Access", ex.Message, rs.TxnID)
            End Try
        Next

        'Child tables

        'expenseLineRetList
        If gSupportSubTablesPopulate = True Then
            ' The child passes start only after every header has been processed, and each of the
            ' three child tables gets its own full pass over the charge list.
            For Each rs As CreditCardCharge In _creditCardChargeList
                ' A charge with no expense lines is skipped completely. No delete runs for it, so
                ' rows already stored for that TxnID remain in expenselineret.
                If rs.expenseLineRetList.Count > 0 Then
                    ' Cancellation is checked only for charges that have lines to write. Exiting
                    ' here leaves earlier charges' lines written, and the later child tables are
                    ' not processed.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    'to avoid duplicate records make sure we delete them before we start adding
                    DeleteChildRecordFromDB("expenselineret", rs.TxnID)
                    ' Tells listeners which child table is being filled. The empty-string event
                    ' after the inner loop clears it again.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' Counts lines within this charge only. It restarts at 0 for each charge,
                    ' while the denominator passed with it covers the whole batch.
                    Dim expenselinelineCount As Long = 0

                    ' Each line gets its own Try block, so one failing line is logged and the
                    ' remaining lines of the same charge are still inserted.
                    For Each li As ExpenseLineRet In rs.expenseLineRetList
                        Try

                            expenselinelineCount += 1
                            ' For example, the second line of a charge in a batch with 40 expense
                            ' lines in total reports 2 and 40.
                            RaiseEvent ChildRecordEvent(expenselinelineCount, expenselinelinecounter)
                            MySQLPart1 = ""
                            MySQLPart2 = ""
                            ' Every expense line is inserted as a new row. The delete above is
                            ' what keeps repeated runs from stacking duplicate rows.
                            SQL = "INSERT INTO expenselineret ( "

                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID is the comma-less first column of this INSERT,
                                ' following the same pattern as the header INSERT.
                                If li.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", li.TxnLineID)
                                    MySQLPart1 &= "TxnLineID"
                                    MySQLPart2 &= "@TxnLineID"
                                End If
                                If li.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", li.AccountRef_ListID)
                                    MySQLPart1 &= ",AccountRef_ListID"
                                    MySQLPart2 &= ",@AccountRef_ListID"
                                End If
                                If li.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", li.AccountRef_FullName)
                                    MySQLPart1 &= ",AccountRef_FullName"
                                    MySQLPart2 &= ",@AccountRef_FullName"
                                End If
                                If li.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(li.Amount))
                                    MySQLPart1 &= ",Amount"
                                    MySQLPart2 &= ",@Amount"
                                End If
                                ' The bracket and the @FooMemo name work the same way as in the
                                ' header statements: brackets for the keyword, and a
                                ' position-bound marker.
                                If li.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", li.Memo)
                                    MySQLPart1 &= ",[Memo]"
                                    MySQLPart2 &= ",@FooMemo"
                                End If
                                If li.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", li.CustomerRef_ListID)
                                    MySQLPart1 &= ",CustomerRef_ListID"
                                    MySQLPart2 &= ",@CustomerRef_ListID"
                                End If
                                If li.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", li.CustomerRef_FullName)
                                    MySQLPart1 &= ",CustomerRef_FullName"
                                    MySQLPart2 &= ",@CustomerRef_FullName"
                                End If
                                If li.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", li.ClassRef_ListID)
                                    MySQLPart1 &= ",ClassRef_ListID"
                                    MySQLPart2 &= ",@ClassRef_ListID"
                                End If
                                If li.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", li.ClassRef_FullName)
                                    MySQLPart1 &= ",ClassRef_FullName"
                                    MySQLPart2 &= ",@ClassRef_FullName"
                                End If
                                If li.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", li.SalesTaxCodeRef_ListID)
                                    MySQLPart1 &= ",SalesTaxCodeRef_ListID"
                                    MySQLPart2 &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If li.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", li.SalesTaxCodeRef_FullName)
                                    MySQLPart1 &= ",SalesTaxCodeRef_FullName"
                                    MySQLPart2 &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If li.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", li.BillableStatus)
                                    MySQLPart1 &= ",BillableStatus"
                                    MySQLPart2 &= ",@BillableStatus"
                                End If
                                If li.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", li.SalesRepRef_ListID)
                                    MySQLPart1 &= ",SalesRepRef_ListID"
                                    MySQLPart2 &= ",@SalesRepRef_ListID"
                                End If
                                If li.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", li.SalesRepRef_FullName)
                                    MySQLPart1 &= ",SalesRepRef_FullName"
                                    MySQLPart2 &= ",@SalesRepRef_FullName"
                                End If
                                ' The fifteen custom fields are written only when they hold text,
                                ' so an expense line with no custom data inserts none of those
                                ' columns.
                                If li.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", li.CustomField1)
                                    MySQLPart1 &= ",CustomField1"
                                    MySQLPart2 &= ",@CustomField1"
                                End If
                                If li.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", li.CustomField2)
                                    MySQLPart1 &= ",CustomField2"
                                    MySQLPart2 &= ",@CustomField2"
                                End If
                                If li.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", li.CustomField3)
                                    MySQLPart1 &= ",CustomField3"
                                    MySQLPart2 &= ",@CustomField3"
                                End If
                                If li.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", li.CustomField4)
                                    MySQLPart1 &= ",CustomField4"
                                    MySQLPart2 &= ",@CustomField4"
                                End If
                                If li.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", li.CustomField5)
                                    MySQLPart1 &= ",CustomField5"
                                    MySQLPart2 &= ",@CustomField5"
                                End If
                                If li.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", li.CustomField6)
                                    MySQLPart1 &= ",CustomField6"
                                    MySQLPart2 &= ",@CustomField6"
                                End If
                                If li.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", li.CustomField7)
                                    MySQLPart1 &= ",CustomField7"
                                    MySQLPart2 &= ",@CustomField7"
                                End If
                                If li.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", li.CustomField8)
                                    MySQLPart1 &= ",CustomField8"
                                    MySQLPart2 &= ",@CustomField8"
                                End If
                                If li.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", li.CustomField9)
                                    MySQLPart1 &= ",CustomField9"
                                    MySQLPart2 &= ",@CustomField9"
                                End If
                                If li.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", li.CustomField10)
                                    MySQLPart1 &= ",CustomField10"
                                    MySQLPart2 &= ",@CustomField10"
                                End If
                                If li.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", li.CustomField11)
                                    MySQLPart1 &= ",CustomField11"
                                    MySQLPart2 &= ",@CustomField11"
                                End If
                                If li.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", li.CustomField12)
                                    MySQLPart1 &= ",CustomField12"
                                    MySQLPart2 &= ",@CustomField12"
                                End If
                                If li.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", li.CustomField13)
                                    MySQLPart1 &= ",CustomField13"
                                    MySQLPart2 &= ",@CustomField13"
                                End If
                                If li.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", li.CustomField14)
                                    MySQLPart1 &= ",CustomField14"
                                    MySQLPart2 &= ",@CustomField14"
                                End If
                                If li.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", li.CustomField15)
                                    MySQLPart1 &= ",CustomField15"
                                    MySQLPart2 &= ",@CustomField15"
                                End If
                                ' PARENT_IDKEY links the line row to its parent. It is taken from
                                ' the line object itself, not from rs.TxnID, so this INSERT relies
                                ' on it already being set.
                                If li.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", li.PARENT_IDKEY)
                                    MySQLPart1 &= ",PARENT_IDKEY"
                                    MySQLPart2 &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a line with no sequence number, and the column is then
                                ' left out. Any other value is passed as text, so SeqNum 3 is sent
                                ' as "3".
                                If li.SeqNum <> -1 Then        ' Do not put blank line.
                                    .Parameters.AddWithValue("@SeqNum", li.SeqNum.ToString)
                                    MySQLPart1 &= ",SeqNum"
                                    MySQLPart2 &= ",@SeqNum"
                                End If
                                ' Completes the expense-line INSERT. The markers in MySQLPart2 are
                                ' in the same order the parameters were added above.
                                SQL &= MySQLPart1 & " ) VALUES ( " & MySQLPart2 & " )"
                                .Connection = oConnAccess
                                .CommandType = System.Data.CommandType.Text
                                .CommandText = SQL
                            End With
                            ' Runs this line's INSERT. A failure here skips the Dispose and moves
                            ' to the Catch block for this line only.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The log entry is keyed by TxnLineID rather than by the parent TxnID.
                            ' After logging, the loop continues with the next expense line.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" + li.TxnLineID + ". " & SQL & " " & ex.Message, gMyName, False)
                            ' The error is recorded under the literal name "ExpenseLineRet",
                            ' separate from the header table name used for charge failures.
                            NewError("ExpenseLineRet", "Populating Access", ex.Message, li.TxnLineID)
                        End Try
                    Next
                    ' Clears the child-table name once this charge's expense lines are done.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            'itemLineRetList
            For Each rs As CreditCardCharge In _creditCardChargeList
                ' The item-line pass has the same structure as the expense pass. Charges without
                ' item lines are skipped and keep any stored itemlineret rows.
                If rs.itemLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    'to avoid duplicate records make sure we delete them before we start adding
                    DeleteChildRecordFromDB("itemlineret", rs.TxnID)
                    ' The item-line rows of this charge are replaced as a set, after the delete
                    ' keyed on rs.TxnID just above.
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim itemlinelineCount As Long = 0

                    ' Each item line is handled on its own, and its failure does not stop the
                    ' lines after it.
                    For Each li As ItemLineRet In rs.itemLineRetList
                        Try

                            itemlinelineCount += 1
                            ' The denominator is the batch-wide item-line total built in the first
                            ' pass, which includes only charges whose header write succeeded.
                            RaiseEvent ChildRecordEvent(itemlinelineCount, itemlinelinecounter)
                            MySQLPart1 = ""
                            MySQLPart2 = ""
                            ' Direct item lines of the charge go into itemlineret. Item lines
                            ' nested under a group are written to the same table later, in the
                            ' group pass.
                            SQL = "INSERT INTO itemlineret ( "

                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens the column list without a comma. The fields that
                                ' follow append ",Name" and ",@Name" in the same order.
                                If li.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", li.TxnLineID)
                                    MySQLPart1 &= "TxnLineID"
                                    MySQLPart2 &= "@TxnLineID"
                                End If
                                If li.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", li.ItemRef_ListID)
                                    MySQLPart1 &= ",ItemRef_ListID"
                                    MySQLPart2 &= ",@ItemRef_ListID"
                                End If
                                If li.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", li.ItemRef_FullName)
                                    MySQLPart1 &= ",ItemRef_FullName"
                                    MySQLPart2 &= ",@ItemRef_FullName"
                                End If
                                If li.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", li.SalesRepRef_ListID)
                                    MySQLPart1 &= ",SalesRepRef_ListID"
                                    MySQLPart2 &= ",@SalesRepRef_ListID"
                                End If
                                If li.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", li.SalesRepRef_FullName)
                                    MySQLPart1 &= ",SalesRepRef_FullName"
                                    MySQLPart2 &= ",@SalesRepRef_FullName"
                                End If
                                If li.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", li.InvSiteRef_ListID)
                                    MySQLPart1 &= ",InvSiteRef_ListID"
                                    MySQLPart2 &= ",@InvSiteRef_ListID"
                                End If
                                If li.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", li.InvSiteRef_FullName)
                                    MySQLPart1 &= ",InvSiteRef_FullName"
                                    MySQLPart2 &= ",@InvSiteRef_FullName"
                                End If
                                If li.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", li.InvSiteLocRef_ListID)
                                    MySQLPart1 &= ",InvSiteLocRef_ListID"
                                    MySQLPart2 &= ",@InvSiteLocRef_ListID"
                                End If
                                If li.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", li.InvSiteLocRef_FullName)
                                    MySQLPart1 &= ",InvSiteLocRef_FullName"
                                    MySQLPart2 &= ",@InvSiteLocRef_FullName"
                                End If
                                If li.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", li.SerialNumber)
                                    MySQLPart1 &= ",SerialNumber"
                                    MySQLPart2 &= ",@SerialNumber"
                                End If
                                If li.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", li.LotNumber)
                                    MySQLPart1 &= ",LotNumber"
                                    MySQLPart2 &= ",@LotNumber"
                                End If
                                ' Desc is an SQL keyword, so the column is bracketed. The marker
                                ' gets the distinct name @FooDesc, but only its position matters
                                ' for binding.
                                If li.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", li.Desc)
                                    MySQLPart1 &= ",[Desc]"
                                    MySQLPart2 &= ",@FooDesc"
                                End If
                                ' Quantity is parsed as a Decimal under the current culture. Text
                                ' that is not numeric fails this line and only this line.
                                If li.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(li.Quantity))
                                    MySQLPart1 &= ",Quantity"
                                    MySQLPart2 &= ",@Quantity"
                                End If
                                If li.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", li.UnitOfMeasure)
                                    MySQLPart1 &= ",UnitOfMeasure"
                                    MySQLPart2 &= ",@UnitOfMeasure"
                                End If
                                If li.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", li.OverrideUOMSetRef_ListID)
                                    MySQLPart1 &= ",OverrideUOMSetRef_ListID"
                                    MySQLPart2 &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If li.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", li.OverrideUOMSetRef_FullName)
                                    MySQLPart1 &= ",OverrideUOMSetRef_FullName"
                                    MySQLPart2 &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Cost and Amount are parsed the same way. An empty value leaves
                                ' the column out of the INSERT rather than storing zero.
                                If li.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(li.Cost))
                                    MySQLPart1 &= ",Cost"
                                    MySQLPart2 &= ",@Cost"
                                End If
                                If li.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(li.Amount))
                                    MySQLPart1 &= ",Amount"
                                    MySQLPart2 &= ",@Amount"
                                End If
                                If li.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", li.CustomerRef_ListID)
                                    MySQLPart1 &= ",CustomerRef_ListID"
                                    MySQLPart2 &= ",@CustomerRef_ListID"
                                End If
                                If li.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", li.CustomerRef_FullName)
                                    MySQLPart1 &= ",CustomerRef_FullName"
                                    MySQLPart2 &= ",@CustomerRef_FullName"
                                End If
                                If li.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", li.ClassRef_ListID)
                                    MySQLPart1 &= ",ClassRef_ListID"
                                    MySQLPart2 &= ",@ClassRef_ListID"
                                End If
                                If li.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", li.ClassRef_FullName)
                                    MySQLPart1 &= ",ClassRef_FullName"
                                    MySQLPart2 &= ",@ClassRef_FullName"
                                End If
                                If li.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", li.SalesTaxCodeRef_ListID)
                                    MySQLPart1 &= ",SalesTaxCodeRef_ListID"
                                    MySQLPart2 &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If li.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", li.SalesTaxCodeRef_FullName)
                                    MySQLPart1 &= ",SalesTaxCodeRef_FullName"
                                    MySQLPart2 &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If li.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", li.BillableStatus)
                                    MySQLPart1 &= ",BillableStatus"
                                    MySQLPart2 &= ",@BillableStatus"
                                End If
                                ' The linked-transaction pair is written only when present.
                                ' Neither field is converted, so both are stored as text.
                                If li.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", li.LinkedTxnID)
                                    MySQLPart1 &= ",LinkedTxnID"
                                    MySQLPart2 &= ",@LinkedTxnID"
                                End If
                                If li.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", li.LinkedTxnLineID)
                                    MySQLPart1 &= ",LinkedTxnLineID"
                                    MySQLPart2 &= ",@LinkedTxnLineID"
                                End If
                                If li.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", li.CustomField1)
                                    MySQLPart1 &= ",CustomField1"
                                    MySQLPart2 &= ",@CustomField1"
                                End If
                                If li.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", li.CustomField2)
                                    MySQLPart1 &= ",CustomField2"
                                    MySQLPart2 &= ",@CustomField2"
                                End If
                                If li.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", li.CustomField3)
                                    MySQLPart1 &= ",CustomField3"
                                    MySQLPart2 &= ",@CustomField3"
                                End If
                                If li.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", li.CustomField4)
                                    MySQLPart1 &= ",CustomField4"
                                    MySQLPart2 &= ",@CustomField4"
                                End If
                                If li.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", li.CustomField5)
                                    MySQLPart1 &= ",CustomField5"
                                    MySQLPart2 &= ",@CustomField5"
                                End If
                                If li.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", li.CustomField6)
                                    MySQLPart1 &= ",CustomField6"
                                    MySQLPart2 &= ",@CustomField6"
                                End If
                                If li.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", li.CustomField7)
                                    MySQLPart1 &= ",CustomField7"
                                    MySQLPart2 &= ",@CustomField7"
                                End If
                                If li.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", li.CustomField8)
                                    MySQLPart1 &= ",CustomField8"
                                    MySQLPart2 &= ",@CustomField8"
                                End If
                                If li.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", li.CustomField9)
                                    MySQLPart1 &= ",CustomField9"
                                    MySQLPart2 &= ",@CustomField9"
                                End If
                                If li.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", li.CustomField10)
                                    MySQLPart1 &= ",CustomField10"
                                    MySQLPart2 &= ",@CustomField10"
                                End If
                                If li.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", li.CustomField11)
                                    MySQLPart1 &= ",CustomField11"
                                    MySQLPart2 &= ",@CustomField11"
                                End If
                                If li.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", li.CustomField12)
                                    MySQLPart1 &= ",CustomField12"
                                    MySQLPart2 &= ",@CustomField12"
                                End If
                                If li.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", li.CustomField13)
                                    MySQLPart1 &= ",CustomField13"
                                    MySQLPart2 &= ",@CustomField13"
                                End If
                                If li.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", li.CustomField14)
                                    MySQLPart1 &= ",CustomField14"
                                    MySQLPart2 &= ",@CustomField14"
                                End If
                                If li.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", li.CustomField15)
                                    MySQLPart1 &= ",CustomField15"
                                    MySQLPart2 &= ",@CustomField15"
                                End If
                                If li.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", li.PARENT_IDKEY)
                                    MySQLPart1 &= ",PARENT_IDKEY"
                                    MySQLPart2 &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is sent only when non-empty. Direct item lines
                                ' that carry one will store it the same way grouped lines do.
                                If li.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", li.GroupPARENT_IDKEY)
                                    MySQLPart1 &= ",GroupPARENT_IDKEY"
                                    MySQLPart2 &= ",@GroupPARENT_IDKEY"
                                End If
                                ' The same -1 rule as in the expense pass applies: no sequence
                                ' number means no SeqNum column in the INSERT.
                                If li.SeqNum <> -1 Then        ' Do not put blank line.
                                    .Parameters.AddWithValue("@SeqNum", li.SeqNum.ToString)
                                    MySQLPart1 &= ",SeqNum"
                                    MySQLPart2 &= ",@SeqNum"
                                End If
                                SQL &= MySQLPart1 & " ) VALUES ( " & MySQLPart2 & " )"
                                .Connection = oConnAccess
                                .CommandType = System.Data.CommandType.Text
                                .CommandText = SQL
                            End With
                            ' Runs the item-line INSERT. An exception goes to the Catch block
                            ' below, and the next item line is still attempted.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The log and the NewError call use the line's TxnLineID, so failures
                            ' can be traced back to individual item lines.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" + li.TxnLineID + ". " & SQL & " " & ex.Message, gMyName, False)
                            NewError("ItemLineRet", "Populating Access", ex.Message, li.TxnLineID)
                        End Try
                    Next
                    ' Clears the child-table name after this charge's item lines.
                    RaiseEvent ChildTableEvent("")
                End If
            Next

            'itemGroupLineRetList
            For Each rs As CreditCardCharge In _creditCardChargeList
                ' The group pass runs last. Each group row is written before its nested item
                ' lines, and those nested lines go into itemlineret.
                If rs.itemGroupLineRetList.Count > 0 Then
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    'to avoid duplicate records make sure we delete them before we start adding
                    DeleteChildRecordFromDB("itemgrouplineret", rs.TxnID)
                    ' The label sent to listeners is "ItemGroupLine", while the table being
                    ' written is itemgrouplineret. The same label is used in NewError.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim itemgrouplinelineCount As Long = 0

                    ' One Try block covers both the group row and all of its nested item lines, so
                    ' a failure anywhere inside skips the rest of that group.
                    For Each li As ItemGroupLineRet In rs.itemGroupLineRetList
                        Try

                            itemgrouplinelineCount += 1
                            ' Progress is reported only per group line. The nested item lines
                            ' written below raise no ChildRecordEvent.
                            RaiseEvent ChildRecordEvent(itemgrouplinelineCount, itemgrouplinelinecounter)
                            MySQLPart1 = ""
                            MySQLPart2 = ""
                            ' A group row has its own column set: the group reference, TotalAmount
                            ' and custom fields, with no cost or linked-transaction fields.
                            SQL = "INSERT INTO itemgrouplineret ( "

                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                If li.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", li.TxnLineID)
                                    MySQLPart1 &= "TxnLineID"
                                    MySQLPart2 &= "@TxnLineID"
                                End If
                                If li.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", li.ItemRef_ListID)
                                    MySQLPart1 &= ",ItemRef_ListID"
                                    MySQLPart2 &= ",@ItemRef_ListID"
                                End If
                                If li.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", li.ItemRef_FullName)
                                    MySQLPart1 &= ",ItemRef_FullName"
                                    MySQLPart2 &= ",@ItemRef_FullName"
                                End If
                                ' The ItemGroupRef pair identifies which group item this line
                                ' expands, and it is stored alongside the ItemRef pair.
                                If li.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", li.ItemGroupRef_ListID)
                                    MySQLPart1 &= ",ItemGroupRef_ListID"
                                    MySQLPart2 &= ",@ItemGroupRef_ListID"
                                End If
                                If li.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", li.ItemGroupRef_FullName)
                                    MySQLPart1 &= ",ItemGroupRef_FullName"
                                    MySQLPart2 &= ",@ItemGroupRef_FullName"
                                End If
                                If li.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", li.Desc)
                                    MySQLPart1 &= ",[Desc]"
                                    MySQLPart2 &= ",@FooDesc"
                                End If
                                If li.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(li.Quantity))
                                    MySQLPart1 &= ",Quantity"
                                    MySQLPart2 &= ",@Quantity"
                                End If
                                If li.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", li.UnitOfMeasure)
                                    MySQLPart1 &= ",UnitOfMeasure"
                                    MySQLPart2 &= ",@UnitOfMeasure"
                                End If
                                If li.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", li.OverrideUOMSetRef_ListID)
                                    MySQLPart1 &= ",OverrideUOMSetRef_ListID"
                                    MySQLPart2 &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If li.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", li.OverrideUOMSetRef_FullName)
                                    MySQLPart1 &= ",OverrideUOMSetRef_FullName"
                                    MySQLPart2 &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' TotalAmount is parsed as a Decimal. If the text cannot be
                                ' parsed, the exception fires before the group row is inserted, so
                                ' none of its nested lines are written either.
                                If li.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(li.TotalAmount))
                                    MySQLPart1 &= ",TotalAmount"
                                    MySQLPart2 &= ",@TotalAmount"
                                End If
                                If li.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", li.CustomField1)
                                    MySQLPart1 &= ",CustomField1"
                                    MySQLPart2 &= ",@CustomField1"
                                End If
                                If li.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", li.CustomField2)
                                    MySQLPart1 &= ",CustomField2"
                                    MySQLPart2 &= ",@CustomField2"
                                End If
                                If li.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", li.CustomField3)
                                    MySQLPart1 &= ",CustomField3"
                                    MySQLPart2 &= ",@CustomField3"
                                End If
                                If li.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", li.CustomField4)
                                    MySQLPart1 &= ",CustomField4"
                                    MySQLPart2 &= ",@CustomField4"
                                End If
                                If li.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", li.CustomField5)
                                    MySQLPart1 &= ",CustomField5"
                                    MySQLPart2 &= ",@CustomField5"
                                End If
                                If li.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", li.CustomField6)
                                    MySQLPart1 &= ",CustomField6"
                                    MySQLPart2 &= ",@CustomField6"
                                End If
                                If li.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", li.CustomField7)
                                    MySQLPart1 &= ",CustomField7"
                                    MySQLPart2 &= ",@CustomField7"
                                End If
                                If li.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", li.CustomField8)
                                    MySQLPart1 &= ",CustomField8"
                                    MySQLPart2 &= ",@CustomField8"
                                End If
                                If li.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", li.CustomField9)
                                    MySQLPart1 &= ",CustomField9"
                                    MySQLPart2 &= ",@CustomField9"
                                End If
                                If li.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", li.CustomField10)
                                    MySQLPart1 &= ",CustomField10"
                                    MySQLPart2 &= ",@CustomField10"
                                End If
                                If li.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", li.CustomField11)
                                    MySQLPart1 &= ",CustomField11"
                                    MySQLPart2 &= ",@CustomField11"
                                End If
                                If li.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", li.CustomField12)
                                    MySQLPart1 &= ",CustomField12"
                                    MySQLPart2 &= ",@CustomField12"
                                End If
                                If li.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", li.CustomField13)
                                    MySQLPart1 &= ",CustomField13"
                                    MySQLPart2 &= ",@CustomField13"
                                End If
                                If li.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", li.CustomField14)
                                    MySQLPart1 &= ",CustomField14"
                                    MySQLPart2 &= ",@CustomField14"
                                End If
                                If li.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", li.CustomField15)
                                    MySQLPart1 &= ",CustomField15"
                                    MySQLPart2 &= ",@CustomField15"
                                End If
                                If li.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", li.PARENT_IDKEY)
                                    MySQLPart1 &= ",PARENT_IDKEY"
                                    MySQLPart2 &= ",@PARENT_IDKEY"
                                End If
                                ' The -1 sentinel again decides whether a SeqNum column appears
                                ' for the group row.
                                If li.SeqNum <> -1 Then        ' Do not put blank line.
                                    .Parameters.AddWithValue("@SeqNum", li.SeqNum.ToString)
                                    MySQLPart1 &= ",SeqNum"
                                    MySQLPart2 &= ",@SeqNum"
                                End If
                                SQL &= MySQLPart1 & " ) VALUES ( " & MySQLPart2 & " )"
                                .Connection = oConnAccess
                                .CommandType = System.Data.CommandType.Text
                                .CommandText = SQL
                            End With
                            ' The group row is committed before any nested line is attempted. A
                            ' nested failure therefore leaves the group row in place without some
                            ' or all of its lines.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                            'Insert the group's itemLineRetList data.
                            DeleteChildRecordFromDB("itemlineret", li.TxnLineID)
                            ' The nested lines are cleared from itemlineret by the group's own
                            ' TxnLineID instead of by the charge's TxnID, and the delete runs even
                            ' when the group has no nested lines.
                            For Each ail As ItemLineRet In li.itemLineRetList
                                MySQLPart1 = ""
                                MySQLPart2 = ""
                                ' Nested lines use the same column mapping as direct item lines,
                                ' so a change to itemlineret columns has to be made in both
                                ' places.
                                SQL = "INSERT INTO itemlineret ( "

                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()

                                    ' TxnLineID leads this column list without a comma, like every
                                    ' other INSERT in this method.
                                    If ail.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", ail.TxnLineID)
                                        MySQLPart1 &= "TxnLineID"
                                        MySQLPart2 &= "@TxnLineID"
                                    End If
                                    If ail.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", ail.ItemRef_ListID)
                                        MySQLPart1 &= ",ItemRef_ListID"
                                        MySQLPart2 &= ",@ItemRef_ListID"
                                    End If
                                    If ail.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", ail.ItemRef_FullName)
                                        MySQLPart1 &= ",ItemRef_FullName"
                                        MySQLPart2 &= ",@ItemRef_FullName"
                                    End If
                                    If ail.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", ail.SalesRepRef_ListID)
                                        MySQLPart1 &= ",SalesRepRef_ListID"
                                        MySQLPart2 &= ",@SalesRepRef_ListID"
                                    End If
                                    If ail.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", ail.SalesRepRef_FullName)
                                        MySQLPart1 &= ",SalesRepRef_FullName"
                                        MySQLPart2 &= ",@SalesRepRef_FullName"
                                    End If
                                    If ail.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", ail.InvSiteRef_ListID)
                                        MySQLPart1 &= ",InvSiteRef_ListID"
                                        MySQLPart2 &= ",@InvSiteRef_ListID"
                                    End If
                                    If ail.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", ail.InvSiteRef_FullName)
                                        MySQLPart1 &= ",InvSiteRef_FullName"
                                        MySQLPart2 &= ",@InvSiteRef_FullName"
                                    End If
                                    If ail.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", ail.InvSiteLocRef_ListID)
                                        MySQLPart1 &= ",InvSiteLocRef_ListID"
                                        MySQLPart2 &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If ail.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", ail.InvSiteLocRef_FullName)
                                        MySQLPart1 &= ",InvSiteLocRef_FullName"
                                        MySQLPart2 &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If ail.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", ail.SerialNumber)
                                        MySQLPart1 &= ",SerialNumber"
                                        MySQLPart2 &= ",@SerialNumber"
                                    End If
                                    If ail.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", ail.LotNumber)
                                        MySQLPart1 &= ",LotNumber"
                                        MySQLPart2 &= ",@LotNumber"
                                    End If
                                    If ail.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", ail.Desc)
                                        MySQLPart1 &= ",[Desc]"
                                        MySQLPart2 &= ",@FooDesc"
                                    End If
                                    If ail.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ail.Quantity))
                                        MySQLPart1 &= ",Quantity"
                                        MySQLPart2 &= ",@Quantity"
                                    End If
                                    If ail.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", ail.UnitOfMeasure)
                                        MySQLPart1 &= ",UnitOfMeasure"
                                        MySQLPart2 &= ",@UnitOfMeasure"
                                    End If
                                    If ail.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ail.OverrideUOMSetRef_ListID)
                                        MySQLPart1 &= ",OverrideUOMSetRef_ListID"
                                        MySQLPart2 &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If ail.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ail.OverrideUOMSetRef_FullName)
                                        MySQLPart1 &= ",OverrideUOMSetRef_FullName"
                                        MySQLPart2 &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' Cost and Amount are converted with Convert.ToDecimal. A bad
                                    ' value throws out of the nested loop and abandons every later
                                    ' line in this group.
                                    If ail.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ail.Cost))
                                        MySQLPart1 &= ",Cost"
                                        MySQLPart2 &= ",@Cost"
                                    End If
                                    If ail.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ail.Amount))
                                        MySQLPart1 &= ",Amount"
                                        MySQLPart2 &= ",@Amount"
                                    End If
                                    If ail.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", ail.CustomerRef_ListID)
                                        MySQLPart1 &= ",CustomerRef_ListID"
                                        MySQLPart2 &= ",@CustomerRef_ListID"
                                    End If
                                    If ail.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", ail.CustomerRef_FullName)
                                        MySQLPart1 &= ",CustomerRef_FullName"
                                        MySQLPart2 &= ",@CustomerRef_FullName"
                                    End If
                                    If ail.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", ail.ClassRef_ListID)
                                        MySQLPart1 &= ",ClassRef_ListID"
                                        MySQLPart2 &= ",@ClassRef_ListID"
                                    End If
                                    If ail.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", ail.ClassRef_FullName)
                                        MySQLPart1 &= ",ClassRef_FullName"
                                        MySQLPart2 &= ",@ClassRef_FullName"
                                    End If
                                    If ail.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ail.SalesTaxCodeRef_ListID)
                                        MySQLPart1 &= ",SalesTaxCodeRef_ListID"
                                        MySQLPart2 &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If ail.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ail.SalesTaxCodeRef_FullName)
                                        MySQLPart1 &= ",SalesTaxCodeRef_FullName"
                                        MySQLPart2 &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If ail.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", ail.BillableStatus)
                                        MySQLPart1 &= ",BillableStatus"
                                        MySQLPart2 &= ",@BillableStatus"
                                    End If
                                    If ail.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", ail.LinkedTxnID)
                                        MySQLPart1 &= ",LinkedTxnID"
                                        MySQLPart2 &= ",@LinkedTxnID"
                                    End If
                                    If ail.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", ail.LinkedTxnLineID)
                                        MySQLPart1 &= ",LinkedTxnLineID"
                                        MySQLPart2 &= ",@LinkedTxnLineID"
                                    End If
                                    If ail.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", ail.CustomField1)
                                        MySQLPart1 &= ",CustomField1"
                                        MySQLPart2 &= ",@CustomField1"
                                    End If
                                    If ail.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", ail.CustomField2)
                                        MySQLPart1 &= ",CustomField2"
                                        MySQLPart2 &= ",@CustomField2"
                                    End If
                                    If ail.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", ail.CustomField3)
                                        MySQLPart1 &= ",CustomField3"
                                        MySQLPart2 &= ",@CustomField3"
                                    End If
                                    If ail.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", ail.CustomField4)
                                        MySQLPart1 &= ",CustomField4"
                                        MySQLPart2 &= ",@CustomField4"
                                    End If
                                    If ail.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", ail.CustomField5)
                                        MySQLPart1 &= ",CustomField5"
                                        MySQLPart2 &= ",@CustomField5"
                                    End If
                                    If ail.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", ail.CustomField6)
                                        MySQLPart1 &= ",CustomField6"
                                        MySQLPart2 &= ",@CustomField6"
                                    End If
                                    If ail.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", ail.CustomField7)
                                        MySQLPart1 &= ",CustomField7"
                                        MySQLPart2 &= ",@CustomField7"
                                    End If
                                    If ail.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", ail.CustomField8)
                                        MySQLPart1 &= ",CustomField8"
                                        MySQLPart2 &= ",@CustomField8"
                                    End If
                                    If ail.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", ail.CustomField9)
                                        MySQLPart1 &= ",CustomField9"
                                        MySQLPart2 &= ",@CustomField9"
                                    End If
                                    If ail.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", ail.CustomField10)
                                        MySQLPart1 &= ",CustomField10"
                                        MySQLPart2 &= ",@CustomField10"
                                    End If
                                    If ail.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", ail.CustomField11)
                                        MySQLPart1 &= ",CustomField11"
                                        MySQLPart2 &= ",@CustomField11"
                                    End If
                                    If ail.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", ail.CustomField12)
                                        MySQLPart1 &= ",CustomField12"
                                        MySQLPart2 &= ",@CustomField12"
                                    End If
                                    If ail.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", ail.CustomField13)
                                        MySQLPart1 &= ",CustomField13"
                                        MySQLPart2 &= ",@CustomField13"
                                    End If
                                    If ail.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", ail.CustomField14)
                                        MySQLPart1 &= ",CustomField14"
                                        MySQLPart2 &= ",@CustomField14"
                                    End If
                                    If ail.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", ail.CustomField15)
                                        MySQLPart1 &= ",CustomField15"
                                        MySQLPart2 &= ",@CustomField15"
                                    End If
                                    If ail.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", ail.PARENT_IDKEY)
                                        MySQLPart1 &= ",PARENT_IDKEY"
                                        MySQLPart2 &= ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written when present and is the column
                                    ' that sets these rows apart from direct item lines in the
                                    ' shared table.
                                    If ail.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", ail.GroupPARENT_IDKEY)
                                        MySQLPart1 &= ",GroupPARENT_IDKEY"
                                        MySQLPart2 &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' Nested lines follow the same SeqNum rule: -1 leaves the
                                    ' column out, and other values are sent as their string form.
                                    If ail.SeqNum <> -1 Then        ' Do not put blank line.
                                        .Parameters.AddWithValue("@SeqNum", ail.SeqNum.ToString)
                                        MySQLPart1 &= ",SeqNum"
                                        MySQLPart2 &= ",@SeqNum"
                                    End If
                                    ' Completes the nested INSERT. The column and marker order
                                    ' matches the order in which the parameters were added to this
                                    ' command.
                                    SQL &= MySQLPart1 & " ) VALUES ( " & MySQLPart2 & " )"
                                    .Connection = oConnAccess
                                    .CommandType = System.Data.CommandType.Text
                                    .CommandText = SQL
                                End With
                                ' A failure in a nested line ends this group's inner loop at once.
                                ' The lines already inserted stay, and the remaining ones are not
                                ' tried.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next

                        Catch ex As Exception
                            ' Nested-line failures are logged under the group's TxnLineID, not the
                            ' item line's own ID, because li is the only line variable in scope
                            ' here.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" + li.TxnLineID + ". " & SQL & " " & ex.Message, gMyName, False)
                            ' Both group-row and nested-line failures are reported under the
                            ' single name "ItemGroupLine".
                            NewError("ItemGroupLine", "Populating Access", ex.Message, li.TxnLineID)
                        End Try
                    Next
                    ' Clears the child-table name after this charge's group lines. This is the
                    ' last event raised in the method when it is not cancelled.
                    RaiseEvent ChildTableEvent("")
                End If
            Next
        End If

    End Sub


End Class
