' Copies a list of credit card credit records into Access tables through OleDb. Each record gets
' one parent row, and when sub-table support is on, its expense, item and item-group lines are
' written as well. Each parent is counted by TxnID and then updated in place or inserted. Its
' child lines follow in three later passes over the same list, each calling
' DeleteChildRecordFromDB before inserting a parent's lines. Counts gathered in the first pass
' become the totals for child progress events. Every statement names only the columns that have
' values, with parameters added in placeholder order.
Imports System.Data.OleDb

Partial Public Class CreditCardCredits
    ''' <summary>
    ''' Takes records already held as CreditCardCredit objects and writes them through oConnAccess.
    ''' Nothing here opens that connection, so it must be open before the call; ExecuteScalar and
    ''' ExecuteNonQuery throw on a closed one. The method returns early, skipping all later passes,
    ''' as soon as gCancel is seen set. A failure for one record or one parent's child list is
    ''' logged and recorded through NewError and does not stop the loop. The caller learns of
    ''' failures only through those channels and through the gRowsAdded and gRowsUpdated totals.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _CreditCardCreditList As List(Of CreditCardCredit))
        Dim Sql As String = ""
        ' Insertstr holds the SQL text of the statement being built. It lives outside every loop
        ' so each Catch can write the last statement tried into the log. If a conversion throws
        ' before the text is finished, the log shows the text only as far as it had been built,
        ' which points at the column that failed.
        Dim Insertstr As String = ""
        Dim SqlInsert As String = ""
        Dim SqlValue As String = ""
        ' Holds the COUNT(*) result of the TxnID lookup. It is an Object because ExecuteScalar
        ' returns one, and the later comparison with 0 relies on late binding. It is declared once
        ' for the whole list. When the lookup is skipped for an element, the value left by the
        ' previous lookup, or the starting 0, decides between update and insert.
        Dim vNumberOfDependents As Object = 0
        ' These three totals add up the child list sizes of every record whose parent statement
        ' finished without an exception. The child passes use them as the denominator of
        ' ChildRecordEvent, so they must be complete before any child pass starts. That is why the
        ' parent loop runs over the whole list first and the child passes walk the list again
        ' afterwards.
        Dim expenseLineRetCounter As Long = 0
        Dim itemLineRetCounter As Long = 0
        Dim itemGroupLineRetCounter As Long = 0

        ' First pass: one upsert per record. The Try sits inside the loop, so a bad record is
        ' logged and skipped while the remaining records are still written. A bad record here is,
        ' for example, one with a date string Convert.ToDateTime cannot read.
        For Each elem In _CreditCardCreditList

            Try
                ' Raised once per record with the same text, so a listener sees the status message
                ' repeated for each record rather than once for the table.
                RaiseEvent StatusEvent("Sending to database: " & "CreditCardCredit")


                'Clearing up
                If gCancel Then
                    ' Cancellation is polled once per record, before any database work for it.
                    ' Exit Sub leaves the whole method, so none of the child passes run either.
                    ' Rows already written stay in the tables, because no transaction wraps these
                    ' statements.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The TxnID lookup runs when any of the three flags holds. VB's Or evaluates all
                ' three operands, which costs nothing here since each is a plain value. When none
                ' holds, no query is sent and vNumberOfDependents keeps whatever it held before.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    Sql = "SELECT COUNT(*) FROM creditcardcredit WHERE TxnID = @TxnID"
                    commandAccess = New OleDbCommand(Sql, oConnAccess)
                    ' If(elem.TxnID, "") turns a Nothing TxnID into an empty string, so the
                    ' parameter always carries a value. A record with no TxnID therefore counts
                    ' the rows whose TxnID is the empty string.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(elem.TxnID, ""))
                    ' COUNT(*) returns a single number. It is 0 when no row has this TxnID and 1
                    ' or more when one already exists.
                    vNumberOfDependents = commandAccess.ExecuteScalar
                End If

                ' Example: a record whose TxnID already has one stored row gives a count of 1. The
                ' UPDATE branch then rewrites that row and gRowsUpdated grows by one. A count of 0
                ' sends the record to the INSERT branch, and gRowsAdded grows instead.
                If vNumberOfDependents > 0 Then
                    ' The SET list is built by appending ",column=@param" pieces. The space after
                    ' Set matters: when TimeCreated is empty, the first piece appended starts with
                    ' a comma. The Replace call further down looks for exactly "Set ," to remove
                    ' that comma.
                    Insertstr = "UPDATE creditcardcredit Set "
                    ' A fresh command is made for every statement. OleDb binds parameters by
                    ' position, not by name, so the order of AddWithValue calls must match the
                    ' order in which placeholders appear in the text. Each column's parameter is
                    ' therefore added in the same step that appends its placeholder. Moving one
                    ' without the other would feed values into the wrong columns.
                    commandAccess = New OleDbCommand
                    commandAccess.Parameters.Clear()

                    With commandAccess
                        ' TimeCreated is the only SET piece written without a leading comma, since
                        ' it is meant to come first. Date fields go through Convert.ToDateTime,
                        ' which parses with the current culture. Text it cannot read throws
                        ' FormatException and sends the whole record to the Catch.
                        If elem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(elem.TimeCreated))
                            Insertstr &= "TimeCreated=@TimeCreated"
                        End If
                        ' Columns guarded this way are left out of the SET list when the source
                        ' value is empty. The stored value in that column then stays as it was
                        ' rather than being blanked.
                        If elem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(elem.TimeModified))
                            Insertstr &= ",TimeModified=@TimeModified"
                        End If
                        If elem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", elem.EditSequence)
                            Insertstr &= ",EditSequence=@EditSequence"
                        End If
                        If elem.TxnNumber <> "" Then
                            ' Int32.Parse accepts only a whole-number string. Text such as "12.0",
                            ' or a value past Int32.MaxValue, throws, and the record is then
                            ' logged and skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(elem.TxnNumber))
                            Insertstr &= ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference columns follow a different rule from the optional ones. They
                        ' are always part of the SET list, and an empty source value is bound as
                        ' DBNull, so an emptied reference in the source clears the stored column.
                        ' Because this column is always appended, the SET list is never empty,
                        ' even when every optional field is blank.
                        If elem.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", elem.AccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        Insertstr &= ",AccountRef_ListID=@AccountRef_ListID"
                        If elem.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", elem.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        Insertstr &= ",AccountRef_FullName=@AccountRef_FullName"
                        If elem.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", elem.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        Insertstr &= ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If elem.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", elem.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        Insertstr &= ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        ' TxnDate is optional like the timestamps: an empty value keeps the stored
                        ' date, and unreadable text throws before the statement runs.
                        If elem.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(elem.TxnDate))
                            Insertstr &= ",TxnDate=@TxnDate"
                        End If
                        ' Amount, ExchangeRate and AmountInHomeCurrency go through
                        ' Convert.ToDecimal, which also parses with the current culture. "12.50"
                        ' becomes 12.50D where the decimal separator is a period. Text the culture
                        ' cannot read throws and skips the record.
                        If elem.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(elem.Amount))
                            Insertstr &= ",Amount=@Amount"
                        End If
                        If elem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", elem.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        Insertstr &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If elem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", elem.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        Insertstr &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If elem.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(elem.ExchangeRate))
                            Insertstr &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If elem.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(elem.AmountInHomeCurrency))
                            Insertstr &= ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber and Memo take the always-written path too, so clearing either
                        ' one in the source nulls the stored value.
                        If elem.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", elem.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        Insertstr &= ",RefNumber=@RefNumber"
                        If elem.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", elem.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is quoted in brackets because it is a reserved word in Access SQL.
                        ' Its placeholder is named @FooMemo. Since binding goes by position, the
                        ' placeholder name does not have to match the column name.
                        Insertstr &= ",[Memo]=@FooMemo"
                        ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                        ' letter case and with surrounding white space trimmed. Values such as "1"
                        ' or "yes" throw, and the record is skipped.
                        If elem.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(elem.IsTaxIncluded))
                            Insertstr &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' Unlike the account, payee and currency references, the sales tax code
                        ' reference is optional. An empty value leaves the stored columns
                        ' untouched instead of nulling them.
                        If elem.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", elem.SalesTaxCodeRef_ListID)
                            Insertstr &= ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If elem.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", elem.SalesTaxCodeRef_FullName)
                            Insertstr &= ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If elem.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", elem.ExternalGUID)
                            Insertstr &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData is written only when present, so an update with no user data
                        ' keeps whatever was stored before.
                        If elem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", elem.UserData)
                            Insertstr &= ",UserData=@UserData"
                        End If
                        ' Example: TimeCreated empty and TimeModified present gives "UPDATE
                        ' creditcardcredit Set ,TimeModified=@TimeModified,...". This Replace
                        ' turns it into "UPDATE creditcardcredit Set
                        ' TimeModified=@TimeModified,...". When TimeCreated is present, the text
                        ' holds no "Set ," and nothing changes.
                        Insertstr = Insertstr.Replace("Set ,", "Set ")
                        ' @TxnID is added after every SET parameter because its placeholder sits
                        ' at the very end of the statement. Adding it earlier would shift every
                        ' positional value by one slot.
                        If elem.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", elem.TxnID)
                            Insertstr &= " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Insertstr
                    End With
                    ' Runs the UPDATE and counts it in gRowsUpdated. The return value of
                    ' ExecuteNonQuery is not read, so the count goes up once per statement
                    ' executed, whatever number of rows the database reports as affected.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else
                    ' INSERT branch: column names and placeholders are collected in two parallel
                    ' strings, so the Nth column lines up with the Nth placeholder and the Nth
                    ' parameter. Both strings are reset for each record because they are declared
                    ' outside the loop and would otherwise keep the previous record's columns.
                    SqlInsert = ""
                    SqlValue = ""
                    Insertstr = "INSERT INTO creditcardcredit ( "
                    commandAccess = New OleDbCommand
                    commandAccess.Parameters.Clear()

                    With commandAccess
                        ' TxnID is appended without a leading comma because it opens both lists.
                        ' Every later column brings its own leading comma.
                        If elem.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", elem.TxnID)
                            SqlInsert &= "TxnID"
                            SqlValue &= "@TxnID"
                        End If
                        ' Each optional field below adds its column, its placeholder and its
                        ' parameter together, in the same order in all three places.
                        If elem.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(elem.TimeCreated))
                            SqlInsert &= ",TimeCreated"
                            SqlValue &= ",@TimeCreated"
                        End If
                        If elem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(elem.TimeModified))
                            SqlInsert &= ",TimeModified"
                            SqlValue &= ",@TimeModified"
                        End If
                        If elem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", elem.EditSequence)
                            SqlInsert &= ",EditSequence"
                            SqlValue &= ",@EditSequence"
                        End If
                        If elem.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(elem.TxnNumber))
                            SqlInsert &= ",TxnNumber"
                            SqlValue &= ",@TxnNumber"
                        End If
                        ' In an INSERT, an empty reference is simply left out rather than bound to
                        ' DBNull. The new row gets whatever the table supplies for a column that
                        ' is not named. The UPDATE branch, by contrast, writes DBNull explicitly.
                        If elem.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", elem.AccountRef_ListID)
                            SqlInsert &= ",AccountRef_ListID"
                            SqlValue &= ",@AccountRef_ListID"
                        End If
                        If elem.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", elem.AccountRef_FullName)
                            SqlInsert &= ",AccountRef_FullName"
                            SqlValue &= ",@AccountRef_FullName"
                        End If
                        If elem.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", elem.PayeeEntityRef_ListID)
                            SqlInsert &= ",PayeeEntityRef_ListID"
                            SqlValue &= ",@PayeeEntityRef_ListID"
                        End If
                        If elem.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", elem.PayeeEntityRef_FullName)
                            SqlInsert &= ",PayeeEntityRef_FullName"
                            SqlValue &= ",@PayeeEntityRef_FullName"
                        End If
                        If elem.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(elem.TxnDate))
                            SqlInsert &= ",TxnDate"
                            SqlValue &= ",@TxnDate"
                        End If
                        ' Same decimal parsing as in the UPDATE branch. A bad amount throws here,
                        ' before anything is sent to the database.
                        If elem.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(elem.Amount))
                            SqlInsert &= ",Amount"
                            SqlValue &= ",@Amount"
                        End If
                        If elem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", elem.CurrencyRef_ListID)
                            SqlInsert &= ",CurrencyRef_ListID"
                            SqlValue &= ",@CurrencyRef_ListID"
                        End If
                        If elem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", elem.CurrencyRef_FullName)
                            SqlInsert &= ",CurrencyRef_FullName"
                            SqlValue &= ",@CurrencyRef_FullName"
                        End If
                        If elem.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(elem.ExchangeRate))
                            SqlInsert &= ",ExchangeRate"
                            SqlValue &= ",@ExchangeRate"
                        End If
                        If elem.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(elem.AmountInHomeCurrency))
                            SqlInsert &= ",AmountInHomeCurrency"
                            SqlValue &= ",@AmountInHomeCurrency"
                        End If
                        If elem.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", elem.RefNumber)
                            SqlInsert &= ",RefNumber"
                            SqlValue &= ",@RefNumber"
                        End If
                        ' Same bracketed [Memo] column and @FooMemo placeholder as in the UPDATE,
                        ' for the same reserved-word reason.
                        If elem.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", elem.Memo)
                            SqlInsert &= ",[Memo]"
                            SqlValue &= ",@FooMemo"
                        End If
                        ' Same string-to-Boolean rule as the update: only "True" or "False" in any
                        ' case parse.
                        If elem.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(elem.IsTaxIncluded))
                            SqlInsert &= ",IsTaxIncluded"
                            SqlValue &= ",@IsTaxIncluded"
                        End If
                        If elem.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", elem.SalesTaxCodeRef_ListID)
                            SqlInsert &= ",SalesTaxCodeRef_ListID"
                            SqlValue &= ",@SalesTaxCodeRef_ListID"
                        End If
                        If elem.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", elem.SalesTaxCodeRef_FullName)
                            SqlInsert &= ",SalesTaxCodeRef_FullName"
                            SqlValue &= ",@SalesTaxCodeRef_FullName"
                        End If
                        If elem.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", elem.ExternalGUID)
                            SqlInsert &= ",ExternalGUID"
                            SqlValue &= ",@ExternalGUID"
                        End If
                        If elem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", elem.UserData)
                            SqlInsert &= ",UserData"
                            SqlValue &= ",@UserData"
                        End If
                        ' Example: a record with TxnID "T1", Amount "12.50" and every other field
                        ' empty yields "INSERT INTO creditcardcredit ( TxnID,Amount ) VALUES (
                        ' @TxnID,@Amount )". It carries two parameters, "T1" then 12.50D, in that
                        ' order.
                        Insertstr &= SqlInsert & " ) VALUES ( " & SqlValue & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = Insertstr
                    End With
                    ' The row is counted in gRowsAdded only after ExecuteNonQuery returns. A
                    ' failed insert jumps to the Catch and leaves the count unchanged.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If


                ' Reports progress as rows written so far, updates and inserts together, against
                ' gtotalRecord. Example: after 3 inserts and 2 updates, with gtotalRecord at 10,
                ' the event carries (5, 10).
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Child counts are added only for records whose parent statement succeeded.
                ' Example: two such records with 3 and 2 expense lines give expenseLineRetCounter
                ' a value of 5, the total sent with every expense-line progress event. The child
                ' passes still visit every record, including ones whose parent row failed.
                expenseLineRetCounter += elem.expenseLineRetList.Count
                itemLineRetCounter += elem.itemLineRetList.Count
                itemGroupLineRetCounter += elem.itemGroupLineRetList.Count

            Catch ex As Exception
                ' The log line carries the TxnID, the SQL text as far as it had been built, and
                ' the exception message. Together they let a failing column or conversion be
                ' traced afterwards.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & elem.TxnID & ". " & Insertstr & " " & ex.Message, gMyName, False)
                ' NewError records the failure under TableNameQB with the record's TxnID. The loop
                ' then moves on to the next record.
                NewError(TableNameQB, "Populating Access", ex.Message, elem.TxnID)
            End Try

        Next
        ' Child rows are written only when gSupportSubTablesPopulate is set. Three passes run in
        ' this order: expense lines, item lines, then item-group lines. Each pass walks the whole
        ' record list again, and a cancel in any pass ends the method before the later passes.
        If gSupportSubTablesPopulate Then

            'POPULATE ExpenseLineRet
            For Each elem In _CreditCardCreditList

                ' Records without expense lines are skipped entirely. No cancel check, no
                ' DeleteChildRecordFromDB call and no events are made for them.
                If elem.expenseLineRetList.Count > 0 Then
                    Try

                        'Clearing up
                        If gCancel Then
                            ' Cancellation here is checked once per parent that has lines, not
                            ' once per line. A long list for one parent is therefore finished
                            ' before the flag is seen.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' DeleteChildRecordFromDB is called with the child table name and the
                        ' parent's TxnID before this parent's lines are inserted. The call sits
                        ' inside the Try, so if it throws, none of the parent's lines are written.
                        DeleteChildRecordFromDB("expenselineret", elem.TxnID)

                        ' ChildTableEvent names the child table being filled. The matching call
                        ' with an empty string after the lines marks the end of this parent's
                        ' lines.
                        RaiseEvent ChildTableEvent("ExpenseLineRet")

                        RaiseEvent StatusEvent("Sending to database: " & "ExpenseLineRet")

                        ' childTableCount restarts at 0 for every parent, while
                        ' expenseLineRetCounter covers all parents. Example: parents with 3 and 2
                        ' lines raise ChildRecordEvent with (1,5), (2,5), (3,5), then (1,5),
                        ' (2,5).
                        Dim childTableCount As Long = 0
                        For Each elemsub In elem.expenseLineRetList

                            childTableCount += 1
                            RaiseEvent ChildRecordEvent(childTableCount, expenseLineRetCounter)

                            ' Each child line is a separate INSERT with its own command. The
                            ' column and placeholder strings are cleared so nothing from the
                            ' previous line carries into this one.
                            SqlInsert = ""
                            SqlValue = ""
                            Insertstr = "INSERT INTO expenselineret ( "
                            commandAccess = New OleDbCommand
                            commandAccess.Parameters.Clear()

                            With commandAccess
                                ' TxnLineID opens both lists without a comma, the same way TxnID
                                ' does for the parent row.
                                If elemsub.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", elemsub.TxnLineID)
                                    SqlInsert &= "TxnLineID"
                                    SqlValue &= "@TxnLineID"
                                End If
                                If elemsub.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", elemsub.AccountRef_ListID)
                                    SqlInsert &= ",AccountRef_ListID"
                                    SqlValue &= ",@AccountRef_ListID"
                                End If
                                If elemsub.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", elemsub.AccountRef_FullName)
                                    SqlInsert &= ",AccountRef_FullName"
                                    SqlValue &= ",@AccountRef_FullName"
                                End If
                                If elemsub.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(elemsub.Amount))
                                    SqlInsert &= ",Amount"
                                    SqlValue &= ",@Amount"
                                End If
                                If elemsub.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", elemsub.Memo)
                                    SqlInsert &= ",[Memo]"
                                    SqlValue &= ",@FooMemo"
                                End If
                                If elemsub.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", elemsub.CustomerRef_ListID)
                                    SqlInsert &= ",CustomerRef_ListID"
                                    SqlValue &= ",@CustomerRef_ListID"
                                End If
                                If elemsub.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", elemsub.CustomerRef_FullName)
                                    SqlInsert &= ",CustomerRef_FullName"
                                    SqlValue &= ",@CustomerRef_FullName"
                                End If
                                If elemsub.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", elemsub.ClassRef_ListID)
                                    SqlInsert &= ",ClassRef_ListID"
                                    SqlValue &= ",@ClassRef_ListID"
                                End If
                                If elemsub.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", elemsub.ClassRef_FullName)
                                    SqlInsert &= ",ClassRef_FullName"
                                    SqlValue &= ",@ClassRef_FullName"
                                End If
                                If elemsub.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", elemsub.SalesTaxCodeRef_ListID)
                                    SqlInsert &= ",SalesTaxCodeRef_ListID"
                                    SqlValue &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If elemsub.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", elemsub.SalesTaxCodeRef_FullName)
                                    SqlInsert &= ",SalesTaxCodeRef_FullName"
                                    SqlValue &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If elemsub.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", elemsub.BillableStatus)
                                    SqlInsert &= ",BillableStatus"
                                    SqlValue &= ",@BillableStatus"
                                End If
                                If elemsub.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", elemsub.SalesRepRef_ListID)
                                    SqlInsert &= ",SalesRepRef_ListID"
                                    SqlValue &= ",@SalesRepRef_ListID"
                                End If
                                If elemsub.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", elemsub.SalesRepRef_FullName)
                                    SqlInsert &= ",SalesRepRef_FullName"
                                    SqlValue &= ",@SalesRepRef_FullName"
                                End If
                                If elemsub.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", elemsub.CustomField1)
                                    SqlInsert &= ",CustomField1"
                                    SqlValue &= ",@CustomField1"
                                End If
                                If elemsub.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", elemsub.CustomField2)
                                    SqlInsert &= ",CustomField2"
                                    SqlValue &= ",@CustomField2"
                                End If
                                If elemsub.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", elemsub.CustomField3)
                                    SqlInsert &= ",CustomField3"
                                    SqlValue &= ",@CustomField3"
                                End If
                                If elemsub.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", elemsub.CustomField4)
                                    SqlInsert &= ",CustomField4"
                                    SqlValue &= ",@CustomField4"
                                End If
                                If elemsub.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", elemsub.CustomField5)
                                    SqlInsert &= ",CustomField5"
                                    SqlValue &= ",@CustomField5"
                                End If
                                If elemsub.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", elemsub.CustomField6)
                                    SqlInsert &= ",CustomField6"
                                    SqlValue &= ",@CustomField6"
                                End If
                                If elemsub.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", elemsub.CustomField7)
                                    SqlInsert &= ",CustomField7"
                                    SqlValue &= ",@CustomField7"
                                End If
                                If elemsub.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", elemsub.CustomField8)
                                    SqlInsert &= ",CustomField8"
                                    SqlValue &= ",@CustomField8"
                                End If
                                If elemsub.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", elemsub.CustomField9)
                                    SqlInsert &= ",CustomField9"
                                    SqlValue &= ",@CustomField9"
                                End If
                                If elemsub.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", elemsub.CustomField10)
                                    SqlInsert &= ",CustomField10"
                                    SqlValue &= ",@CustomField10"
                                End If
                                If elemsub.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", elemsub.CustomField11)
                                    SqlInsert &= ",CustomField11"
                                    SqlValue &= ",@CustomField11"
                                End If
                                If elemsub.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", elemsub.CustomField12)
                                    SqlInsert &= ",CustomField12"
                                    SqlValue &= ",@CustomField12"
                                End If
                                If elemsub.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", elemsub.CustomField13)
                                    SqlInsert &= ",CustomField13"
                                    SqlValue &= ",@CustomField13"
                                End If
                                If elemsub.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", elemsub.CustomField14)
                                    SqlInsert &= ",CustomField14"
                                    SqlValue &= ",@CustomField14"
                                End If
                                If elemsub.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", elemsub.CustomField15)
                                    SqlInsert &= ",CustomField15"
                                    SqlValue &= ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is copied as given on the line object. This method
                                ' does not fill it from elem.TxnID, so the link from child row to
                                ' parent row rests on the value already present.
                                If elemsub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", elemsub.PARENT_IDKEY)
                                    SqlInsert &= ",PARENT_IDKEY"
                                    SqlValue &= ",@PARENT_IDKEY"
                                End If
                                ' SeqNum is numeric on the line object and uses -1, not an empty
                                ' string, to mean absent. Any other value, including 0, is
                                ' written. It is bound as text via ToString, so 3 is sent as "3",
                                ' and conversion to the column's type is left to the database.
                                If elemsub.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", elemsub.SeqNum.ToString)
                                    SqlInsert &= ",SeqNum"
                                    SqlValue &= ",@SeqNum"
                                End If
                                ' Example: a line with only TxnLineID "L1" and Amount "4.00" gives
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount ) VALUES (
                                ' @TxnLineID,@Amount )".
                                Insertstr &= SqlInsert & " ) VALUES ( " & SqlValue & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Insertstr
                            End With
                            ' Each line is executed and disposed before the next is built. There
                            ' is no batching, so n lines cost n separate statements on
                            ' oConnAccess.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        ' Raised only when every line of this parent went in. If any insert
                        ' throws, control goes to the Catch, and this reset is not raised for that
                        ' parent.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops the remaining lines of this parent but not the pass, so
                        ' the next parent is still processed. Lines inserted before the failure
                        ' stay in the table. The log carries the parent TxnID and the last
                        ' statement text, while NewError is given an empty id.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & elem.TxnID & ". " & Insertstr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            'POPULATE ItemLineRet
            For Each elem In _CreditCardCreditList

                ' Second pass, item lines. It is built like the expense pass but writes to
                ' itemlineret with its own columns. The cancel check, the DeleteChildRecordFromDB
                ' call and the event pairing follow the same rules.
                If elem.itemLineRetList.Count > 0 Then
                    Try

                        'Clearing up
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        DeleteChildRecordFromDB("itemlineret", elem.TxnID)

                        RaiseEvent ChildTableEvent("ItemLineRet")

                        RaiseEvent StatusEvent("Sending to database: " & "ItemLineRet")

                        Dim childTableCount As Long = 0
                        For Each elemsub In elem.itemLineRetList

                            childTableCount += 1
                            ' Progress here is measured against itemLineRetCounter, which counts
                            ' only top-level item lines. The item lines nested inside groups in
                            ' the third pass are in no total.
                            RaiseEvent ChildRecordEvent(childTableCount, itemLineRetCounter)

                            SqlInsert = ""
                            SqlValue = ""
                            Insertstr = "INSERT INTO itemlineret ( "
                            commandAccess = New OleDbCommand
                            commandAccess.Parameters.Clear()

                            With commandAccess
                                If elemsub.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", elemsub.TxnLineID)
                                    SqlInsert &= "TxnLineID"
                                    SqlValue &= "@TxnLineID"
                                End If
                                ' Item lines carry both a ListID and a FullName for each
                                ' reference. Each is written independently, so a line can store
                                ' one without the other.
                                If elemsub.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", elemsub.ItemRef_ListID)
                                    SqlInsert &= ",ItemRef_ListID"
                                    SqlValue &= ",@ItemRef_ListID"
                                End If
                                If elemsub.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", elemsub.ItemRef_FullName)
                                    SqlInsert &= ",ItemRef_FullName"
                                    SqlValue &= ",@ItemRef_FullName"
                                End If
                                If elemsub.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", elemsub.SalesRepRef_ListID)
                                    SqlInsert &= ",SalesRepRef_ListID"
                                    SqlValue &= ",@SalesRepRef_ListID"
                                End If
                                If elemsub.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", elemsub.SalesRepRef_FullName)
                                    SqlInsert &= ",SalesRepRef_FullName"
                                    SqlValue &= ",@SalesRepRef_FullName"
                                End If
                                If elemsub.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", elemsub.InvSiteRef_ListID)
                                    SqlInsert &= ",InvSiteRef_ListID"
                                    SqlValue &= ",@InvSiteRef_ListID"
                                End If
                                If elemsub.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", elemsub.InvSiteRef_FullName)
                                    SqlInsert &= ",InvSiteRef_FullName"
                                    SqlValue &= ",@InvSiteRef_FullName"
                                End If
                                If elemsub.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", elemsub.InvSiteLocRef_ListID)
                                    SqlInsert &= ",InvSiteLocRef_ListID"
                                    SqlValue &= ",@InvSiteLocRef_ListID"
                                End If
                                If elemsub.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", elemsub.InvSiteLocRef_FullName)
                                    SqlInsert &= ",InvSiteLocRef_FullName"
                                    SqlValue &= ",@InvSiteLocRef_FullName"
                                End If
                                If elemsub.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", elemsub.SerialNumber)
                                    SqlInsert &= ",SerialNumber"
                                    SqlValue &= ",@SerialNumber"
                                End If
                                If elemsub.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", elemsub.LotNumber)
                                    SqlInsert &= ",LotNumber"
                                    SqlValue &= ",@LotNumber"
                                End If
                                ' Desc is bracketed because DESC is a reserved word in SQL, and
                                ' its placeholder is @FooDesc, following the same pattern as Memo.
                                If elemsub.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", elemsub.Desc)
                                    SqlInsert &= ",[Desc]"
                                    SqlValue &= ",@FooDesc"
                                End If
                                ' Quantity, Cost and Amount are parsed with Convert.ToDecimal.
                                ' Text it cannot read throws and ends this parent's remaining
                                ' lines at this point.
                                If elemsub.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(elemsub.Quantity))
                                    SqlInsert &= ",Quantity"
                                    SqlValue &= ",@Quantity"
                                End If
                                If elemsub.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", elemsub.UnitOfMeasure)
                                    SqlInsert &= ",UnitOfMeasure"
                                    SqlValue &= ",@UnitOfMeasure"
                                End If
                                If elemsub.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", elemsub.OverrideUOMSetRef_ListID)
                                    SqlInsert &= ",OverrideUOMSetRef_ListID"
                                    SqlValue &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If elemsub.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", elemsub.OverrideUOMSetRef_FullName)
                                    SqlInsert &= ",OverrideUOMSetRef_FullName"
                                    SqlValue &= ",@OverrideUOMSetRef_FullName"
                                End If
                                If elemsub.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(elemsub.Cost))
                                    SqlInsert &= ",Cost"
                                    SqlValue &= ",@Cost"
                                End If
                                If elemsub.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(elemsub.Amount))
                                    SqlInsert &= ",Amount"
                                    SqlValue &= ",@Amount"
                                End If
                                If elemsub.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", elemsub.CustomerRef_ListID)
                                    SqlInsert &= ",CustomerRef_ListID"
                                    SqlValue &= ",@CustomerRef_ListID"
                                End If
                                If elemsub.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", elemsub.CustomerRef_FullName)
                                    SqlInsert &= ",CustomerRef_FullName"
                                    SqlValue &= ",@CustomerRef_FullName"
                                End If
                                If elemsub.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", elemsub.ClassRef_ListID)
                                    SqlInsert &= ",ClassRef_ListID"
                                    SqlValue &= ",@ClassRef_ListID"
                                End If
                                If elemsub.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", elemsub.ClassRef_FullName)
                                    SqlInsert &= ",ClassRef_FullName"
                                    SqlValue &= ",@ClassRef_FullName"
                                End If
                                If elemsub.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", elemsub.SalesTaxCodeRef_ListID)
                                    SqlInsert &= ",SalesTaxCodeRef_ListID"
                                    SqlValue &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If elemsub.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", elemsub.SalesTaxCodeRef_FullName)
                                    SqlInsert &= ",SalesTaxCodeRef_FullName"
                                    SqlValue &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If elemsub.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", elemsub.BillableStatus)
                                    SqlInsert &= ",BillableStatus"
                                    SqlValue &= ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as text on the line.
                                ' Nothing here checks that the linked transaction or line exists.
                                If elemsub.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", elemsub.LinkedTxnID)
                                    SqlInsert &= ",LinkedTxnID"
                                    SqlValue &= ",@LinkedTxnID"
                                End If
                                If elemsub.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", elemsub.LinkedTxnLineID)
                                    SqlInsert &= ",LinkedTxnLineID"
                                    SqlValue &= ",@LinkedTxnLineID"
                                End If
                                If elemsub.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", elemsub.CustomField1)
                                    SqlInsert &= ",CustomField1"
                                    SqlValue &= ",@CustomField1"
                                End If
                                If elemsub.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", elemsub.CustomField2)
                                    SqlInsert &= ",CustomField2"
                                    SqlValue &= ",@CustomField2"
                                End If
                                If elemsub.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", elemsub.CustomField3)
                                    SqlInsert &= ",CustomField3"
                                    SqlValue &= ",@CustomField3"
                                End If
                                If elemsub.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", elemsub.CustomField4)
                                    SqlInsert &= ",CustomField4"
                                    SqlValue &= ",@CustomField4"
                                End If
                                If elemsub.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", elemsub.CustomField5)
                                    SqlInsert &= ",CustomField5"
                                    SqlValue &= ",@CustomField5"
                                End If
                                If elemsub.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", elemsub.CustomField6)
                                    SqlInsert &= ",CustomField6"
                                    SqlValue &= ",@CustomField6"
                                End If
                                If elemsub.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", elemsub.CustomField7)
                                    SqlInsert &= ",CustomField7"
                                    SqlValue &= ",@CustomField7"
                                End If
                                If elemsub.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", elemsub.CustomField8)
                                    SqlInsert &= ",CustomField8"
                                    SqlValue &= ",@CustomField8"
                                End If
                                If elemsub.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", elemsub.CustomField9)
                                    SqlInsert &= ",CustomField9"
                                    SqlValue &= ",@CustomField9"
                                End If
                                If elemsub.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", elemsub.CustomField10)
                                    SqlInsert &= ",CustomField10"
                                    SqlValue &= ",@CustomField10"
                                End If
                                If elemsub.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", elemsub.CustomField11)
                                    SqlInsert &= ",CustomField11"
                                    SqlValue &= ",@CustomField11"
                                End If
                                If elemsub.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", elemsub.CustomField12)
                                    SqlInsert &= ",CustomField12"
                                    SqlValue &= ",@CustomField12"
                                End If
                                If elemsub.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", elemsub.CustomField13)
                                    SqlInsert &= ",CustomField13"
                                    SqlValue &= ",@CustomField13"
                                End If
                                If elemsub.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", elemsub.CustomField14)
                                    SqlInsert &= ",CustomField14"
                                    SqlValue &= ",@CustomField14"
                                End If
                                If elemsub.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", elemsub.CustomField15)
                                    SqlInsert &= ",CustomField15"
                                    SqlValue &= ",@CustomField15"
                                End If
                                If elemsub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", elemsub.PARENT_IDKEY)
                                    SqlInsert &= ",PARENT_IDKEY"
                                    SqlValue &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when present on the line
                                ' object. The same column is also filled for item lines nested
                                ' under groups in the third pass.
                                If elemsub.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", elemsub.GroupPARENT_IDKEY)
                                    SqlInsert &= ",GroupPARENT_IDKEY"
                                    SqlValue &= ",@GroupPARENT_IDKEY"
                                End If
                                ' Same -1 sentinel rule as for expense lines: only -1 leaves
                                ' SeqNum out.
                                If elemsub.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", elemsub.SeqNum.ToString)
                                    SqlInsert &= ",SeqNum"
                                    SqlValue &= ",@SeqNum"
                                End If
                                Insertstr &= SqlInsert & " ) VALUES ( " & SqlValue & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Insertstr
                            End With
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        ' Marks the end of this parent's item lines; it is skipped when an insert
                        ' throws.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Same handling as the expense pass: this parent's remaining item lines
                        ' are dropped, earlier ones stay, and the next parent is still processed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & elem.TxnID & ". " & Insertstr & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            'POPULATE ItemGroupLine
            For Each elem In _CreditCardCreditList

                ' Third pass, item-group lines. Each group row goes to itemgrouplineret, and right
                ' after it the item lines nested in that group go to itemlineret. One parent can
                ' therefore write to two tables within the same Try.
                If elem.itemGroupLineRetList.Count > 0 Then
                    Try

                        'Clearing up
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' DeleteChildRecordFromDB is called here for the group table with the
                        ' parent's TxnID. For the nested item lines it is called later, once per
                        ' group, with the group line's TxnLineID as the key.
                        DeleteChildRecordFromDB("itemgrouplineret", elem.TxnID)

                        ' The label passed to ChildTableEvent and StatusEvent is ItemGroupLine,
                        ' while the table is itemgrouplineret, so listeners see a label that
                        ' differs from the table name.
                        RaiseEvent ChildTableEvent("ItemGroupLine")

                        RaiseEvent StatusEvent("Sending to database: " & "ItemGroupLine")

                        Dim childTableCount As Long = 0
                        For Each elemsub In elem.itemGroupLineRetList

                            childTableCount += 1
                            ' Progress counts group lines only. The nested item lines inserted for
                            ' each group raise no ChildRecordEvent, so progress can stand still
                            ' while a large group's items are written.
                            RaiseEvent ChildRecordEvent(childTableCount, itemGroupLineRetCounter)

                            SqlInsert = ""
                            SqlValue = ""
                            Insertstr = "INSERT INTO itemgrouplineret ( "
                            commandAccess = New OleDbCommand
                            commandAccess.Parameters.Clear()

                            With commandAccess
                                If elemsub.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", elemsub.TxnLineID)
                                    SqlInsert &= "TxnLineID"
                                    SqlValue &= "@TxnLineID"
                                End If
                                If elemsub.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", elemsub.ItemRef_ListID)
                                    SqlInsert &= ",ItemRef_ListID"
                                    SqlValue &= ",@ItemRef_ListID"
                                End If
                                If elemsub.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", elemsub.ItemRef_FullName)
                                    SqlInsert &= ",ItemRef_FullName"
                                    SqlValue &= ",@ItemRef_FullName"
                                End If
                                ' ItemGroupRef identifies the group item itself. ItemRef columns
                                ' sit beside it and are written independently when present.
                                If elemsub.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", elemsub.ItemGroupRef_ListID)
                                    SqlInsert &= ",ItemGroupRef_ListID"
                                    SqlValue &= ",@ItemGroupRef_ListID"
                                End If
                                If elemsub.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", elemsub.ItemGroupRef_FullName)
                                    SqlInsert &= ",ItemGroupRef_FullName"
                                    SqlValue &= ",@ItemGroupRef_FullName"
                                End If
                                If elemsub.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", elemsub.Desc)
                                    SqlInsert &= ",[Desc]"
                                    SqlValue &= ",@FooDesc"
                                End If
                                If elemsub.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(elemsub.Quantity))
                                    SqlInsert &= ",Quantity"
                                    SqlValue &= ",@Quantity"
                                End If
                                If elemsub.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", elemsub.UnitOfMeasure)
                                    SqlInsert &= ",UnitOfMeasure"
                                    SqlValue &= ",@UnitOfMeasure"
                                End If
                                If elemsub.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", elemsub.OverrideUOMSetRef_ListID)
                                    SqlInsert &= ",OverrideUOMSetRef_ListID"
                                    SqlValue &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If elemsub.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", elemsub.OverrideUOMSetRef_FullName)
                                    SqlInsert &= ",OverrideUOMSetRef_FullName"
                                    SqlValue &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' TotalAmount is the only money field on a group row and uses the
                                ' same culture-dependent decimal parsing.
                                If elemsub.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(elemsub.TotalAmount))
                                    SqlInsert &= ",TotalAmount"
                                    SqlValue &= ",@TotalAmount"
                                End If
                                If elemsub.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", elemsub.CustomField1)
                                    SqlInsert &= ",CustomField1"
                                    SqlValue &= ",@CustomField1"
                                End If
                                If elemsub.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", elemsub.CustomField2)
                                    SqlInsert &= ",CustomField2"
                                    SqlValue &= ",@CustomField2"
                                End If
                                If elemsub.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", elemsub.CustomField3)
                                    SqlInsert &= ",CustomField3"
                                    SqlValue &= ",@CustomField3"
                                End If
                                If elemsub.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", elemsub.CustomField4)
                                    SqlInsert &= ",CustomField4"
                                    SqlValue &= ",@CustomField4"
                                End If
                                If elemsub.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", elemsub.CustomField5)
                                    SqlInsert &= ",CustomField5"
                                    SqlValue &= ",@CustomField5"
                                End If
                                If elemsub.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", elemsub.CustomField6)
                                    SqlInsert &= ",CustomField6"
                                    SqlValue &= ",@CustomField6"
                                End If
                                If elemsub.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", elemsub.CustomField7)
                                    SqlInsert &= ",CustomField7"
                                    SqlValue &= ",@CustomField7"
                                End If
                                If elemsub.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", elemsub.CustomField8)
                                    SqlInsert &= ",CustomField8"
                                    SqlValue &= ",@CustomField8"
                                End If
                                If elemsub.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", elemsub.CustomField9)
                                    SqlInsert &= ",CustomField9"
                                    SqlValue &= ",@CustomField9"
                                End If
                                If elemsub.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", elemsub.CustomField10)
                                    SqlInsert &= ",CustomField10"
                                    SqlValue &= ",@CustomField10"
                                End If
                                If elemsub.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", elemsub.CustomField11)
                                    SqlInsert &= ",CustomField11"
                                    SqlValue &= ",@CustomField11"
                                End If
                                If elemsub.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", elemsub.CustomField12)
                                    SqlInsert &= ",CustomField12"
                                    SqlValue &= ",@CustomField12"
                                End If
                                If elemsub.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", elemsub.CustomField13)
                                    SqlInsert &= ",CustomField13"
                                    SqlValue &= ",@CustomField13"
                                End If
                                If elemsub.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", elemsub.CustomField14)
                                    SqlInsert &= ",CustomField14"
                                    SqlValue &= ",@CustomField14"
                                End If
                                If elemsub.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", elemsub.CustomField15)
                                    SqlInsert &= ",CustomField15"
                                    SqlValue &= ",@CustomField15"
                                End If
                                If elemsub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", elemsub.PARENT_IDKEY)
                                    SqlInsert &= ",PARENT_IDKEY"
                                    SqlValue &= ",@PARENT_IDKEY"
                                End If
                                ' Same -1 sentinel for SeqNum as on every other child row.
                                If elemsub.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", elemsub.SeqNum.ToString)
                                    SqlInsert &= ",SeqNum"
                                    SqlValue &= ",@SeqNum"
                                End If
                                Insertstr &= SqlInsert & " ) VALUES ( " & SqlValue & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Insertstr
                            End With
                            ' The group row is executed before its nested item lines are touched.
                            ' A failure in a nested line leaves the group row in place.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                            'POPULATE Sub-ItemLineRet
                            Call DeleteChildRecordFromDB("itemlineret", elemsub.TxnLineID)
                            ' Before this loop, DeleteChildRecordFromDB is called on itemlineret,
                            ' keyed by the group line's TxnLineID rather than the parent's TxnID.
                            ' Each nested line is then inserted into the same itemlineret table as
                            ' the top-level item lines, with the same list of columns.
                            For Each elemsubsub In elemsub.itemLineRetList
                                SqlInsert = ""
                                SqlValue = ""
                                ' The columns and rules below match the top-level item-line insert
                                ' field for field. Keeping the two lists in step keeps both kinds
                                ' of itemlineret rows carrying the same columns.
                                Insertstr = "INSERT INTO itemlineret ( "
                                commandAccess = New OleDbCommand
                                commandAccess.Parameters.Clear()
                                With commandAccess
                                    If elemsubsub.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", elemsubsub.TxnLineID)
                                        SqlInsert &= "TxnLineID"
                                        SqlValue &= "@TxnLineID"
                                    End If
                                    If elemsubsub.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", elemsubsub.ItemRef_ListID)
                                        SqlInsert &= ",ItemRef_ListID"
                                        SqlValue &= ",@ItemRef_ListID"
                                    End If
                                    If elemsubsub.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", elemsubsub.ItemRef_FullName)
                                        SqlInsert &= ",ItemRef_FullName"
                                        SqlValue &= ",@ItemRef_FullName"
                                    End If
                                    If elemsubsub.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", elemsubsub.SalesRepRef_ListID)
                                        SqlInsert &= ",SalesRepRef_ListID"
                                        SqlValue &= ",@SalesRepRef_ListID"
                                    End If
                                    If elemsubsub.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", elemsubsub.SalesRepRef_FullName)
                                        SqlInsert &= ",SalesRepRef_FullName"
                                        SqlValue &= ",@SalesRepRef_FullName"
                                    End If
                                    If elemsubsub.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", elemsubsub.InvSiteRef_ListID)
                                        SqlInsert &= ",InvSiteRef_ListID"
                                        SqlValue &= ",@InvSiteRef_ListID"
                                    End If
                                    If elemsubsub.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", elemsubsub.InvSiteRef_FullName)
                                        SqlInsert &= ",InvSiteRef_FullName"
                                        SqlValue &= ",@InvSiteRef_FullName"
                                    End If
                                    If elemsubsub.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", elemsubsub.InvSiteLocRef_ListID)
                                        SqlInsert &= ",InvSiteLocRef_ListID"
                                        SqlValue &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If elemsubsub.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", elemsubsub.InvSiteLocRef_FullName)
                                        SqlInsert &= ",InvSiteLocRef_FullName"
                                        SqlValue &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If elemsubsub.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", elemsubsub.SerialNumber)
                                        SqlInsert &= ",SerialNumber"
                                        SqlValue &= ",@SerialNumber"
                                    End If
                                    If elemsubsub.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", elemsubsub.LotNumber)
                                        SqlInsert &= ",LotNumber"
                                        SqlValue &= ",@LotNumber"
                                    End If
                                    ' Same [Desc] bracket and @FooDesc placeholder as the
                                    ' top-level item lines.
                                    If elemsubsub.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", elemsubsub.Desc)
                                        SqlInsert &= ",[Desc]"
                                        SqlValue &= ",@FooDesc"
                                    End If
                                    If elemsubsub.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(elemsubsub.Quantity))
                                        SqlInsert &= ",Quantity"
                                        SqlValue &= ",@Quantity"
                                    End If
                                    If elemsubsub.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", elemsubsub.UnitOfMeasure)
                                        SqlInsert &= ",UnitOfMeasure"
                                        SqlValue &= ",@UnitOfMeasure"
                                    End If
                                    If elemsubsub.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", elemsubsub.OverrideUOMSetRef_ListID)
                                        SqlInsert &= ",OverrideUOMSetRef_ListID"
                                        SqlValue &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If elemsubsub.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", elemsubsub.OverrideUOMSetRef_FullName)
                                        SqlInsert &= ",OverrideUOMSetRef_FullName"
                                        SqlValue &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If elemsubsub.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(elemsubsub.Cost))
                                        SqlInsert &= ",Cost"
                                        SqlValue &= ",@Cost"
                                    End If
                                    If elemsubsub.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(elemsubsub.Amount))
                                        SqlInsert &= ",Amount"
                                        SqlValue &= ",@Amount"
                                    End If
                                    If elemsubsub.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", elemsubsub.CustomerRef_ListID)
                                        SqlInsert &= ",CustomerRef_ListID"
                                        SqlValue &= ",@CustomerRef_ListID"
                                    End If
                                    If elemsubsub.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", elemsubsub.CustomerRef_FullName)
                                        SqlInsert &= ",CustomerRef_FullName"
                                        SqlValue &= ",@CustomerRef_FullName"
                                    End If
                                    If elemsubsub.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", elemsubsub.ClassRef_ListID)
                                        SqlInsert &= ",ClassRef_ListID"
                                        SqlValue &= ",@ClassRef_ListID"
                                    End If
                                    If elemsubsub.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", elemsubsub.ClassRef_FullName)
                                        SqlInsert &= ",ClassRef_FullName"
                                        SqlValue &= ",@ClassRef_FullName"
                                    End If
                                    If elemsubsub.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", elemsubsub.SalesTaxCodeRef_ListID)
                                        SqlInsert &= ",SalesTaxCodeRef_ListID"
                                        SqlValue &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If elemsubsub.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", elemsubsub.SalesTaxCodeRef_FullName)
                                        SqlInsert &= ",SalesTaxCodeRef_FullName"
                                        SqlValue &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If elemsubsub.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", elemsubsub.BillableStatus)
                                        SqlInsert &= ",BillableStatus"
                                        SqlValue &= ",@BillableStatus"
                                    End If
                                    If elemsubsub.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", elemsubsub.LinkedTxnID)
                                        SqlInsert &= ",LinkedTxnID"
                                        SqlValue &= ",@LinkedTxnID"
                                    End If
                                    If elemsubsub.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", elemsubsub.LinkedTxnLineID)
                                        SqlInsert &= ",LinkedTxnLineID"
                                        SqlValue &= ",@LinkedTxnLineID"
                                    End If
                                    If elemsubsub.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", elemsubsub.CustomField1)
                                        SqlInsert &= ",CustomField1"
                                        SqlValue &= ",@CustomField1"
                                    End If
                                    If elemsubsub.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", elemsubsub.CustomField2)
                                        SqlInsert &= ",CustomField2"
                                        SqlValue &= ",@CustomField2"
                                    End If
                                    If elemsubsub.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", elemsubsub.CustomField3)
                                        SqlInsert &= ",CustomField3"
                                        SqlValue &= ",@CustomField3"
                                    End If
                                    If elemsubsub.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", elemsubsub.CustomField4)
                                        SqlInsert &= ",CustomField4"
                                        SqlValue &= ",@CustomField4"
                                    End If
                                    If elemsubsub.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", elemsubsub.CustomField5)
                                        SqlInsert &= ",CustomField5"
                                        SqlValue &= ",@CustomField5"
                                    End If
                                    If elemsubsub.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", elemsubsub.CustomField6)
                                        SqlInsert &= ",CustomField6"
                                        SqlValue &= ",@CustomField6"
                                    End If
                                    If elemsubsub.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", elemsubsub.CustomField7)
                                        SqlInsert &= ",CustomField7"
                                        SqlValue &= ",@CustomField7"
                                    End If
                                    If elemsubsub.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", elemsubsub.CustomField8)
                                        SqlInsert &= ",CustomField8"
                                        SqlValue &= ",@CustomField8"
                                    End If
                                    If elemsubsub.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", elemsubsub.CustomField9)
                                        SqlInsert &= ",CustomField9"
                                        SqlValue &= ",@CustomField9"
                                    End If
                                    If elemsubsub.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", elemsubsub.CustomField10)
                                        SqlInsert &= ",CustomField10"
                                        SqlValue &= ",@CustomField10"
                                    End If
                                    If elemsubsub.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", elemsubsub.CustomField11)
                                        SqlInsert &= ",CustomField11"
                                        SqlValue &= ",@CustomField11"
                                    End If
                                    If elemsubsub.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", elemsubsub.CustomField12)
                                        SqlInsert &= ",CustomField12"
                                        SqlValue &= ",@CustomField12"
                                    End If
                                    If elemsubsub.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", elemsubsub.CustomField13)
                                        SqlInsert &= ",CustomField13"
                                        SqlValue &= ",@CustomField13"
                                    End If
                                    If elemsubsub.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", elemsubsub.CustomField14)
                                        SqlInsert &= ",CustomField14"
                                        SqlValue &= ",@CustomField14"
                                    End If
                                    If elemsubsub.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", elemsubsub.CustomField15)
                                        SqlInsert &= ",CustomField15"
                                        SqlValue &= ",@CustomField15"
                                    End If
                                    If elemsubsub.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", elemsubsub.PARENT_IDKEY)
                                        SqlInsert &= ",PARENT_IDKEY"
                                        SqlValue &= ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is copied as given on the nested line.
                                    ' This loop does not set it from the group row it sits under.
                                    If elemsubsub.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", elemsubsub.GroupPARENT_IDKEY)
                                        SqlInsert &= ",GroupPARENT_IDKEY"
                                        SqlValue &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' Nested lines use the same SeqNum rule: -1 leaves the column
                                    ' out, and any other value is sent as text.
                                    If elemsubsub.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", elemsubsub.SeqNum.ToString)
                                        SqlInsert &= ",SeqNum"
                                        SqlValue &= ",@SeqNum"
                                    End If
                                    Insertstr &= SqlInsert & " ) VALUES ( " & SqlValue & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = Insertstr
                                End With
                                ' No cancel check or progress event happens inside this nested
                                ' loop. All nested lines of a group run once the group row is
                                ' written.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Next

                        ' Raised after every group row and its nested lines for this parent went
                        ' in without an exception.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure in a group row or in any nested line ends this parent's
                        ' remaining groups. Groups and lines written before it stay in their
                        ' tables.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & elem.TxnID & ". " & Insertstr & " " & ex.Message, gMyName, False)
                        ' As in the other child passes, NewError is given an empty id. The loop
                        ' then continues with the next parent, and the method ends after the last
                        ' one.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
End Class
