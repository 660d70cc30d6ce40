Partial Public Class Bills

    ' ----------------------------------------------------------------------------------------------------------
    ' MySQLServerPopulate
    ' ----------------------------------------------------------------------------------------------------------
    Private Sub MySQLServerPopulate(ByVal _billList As List(Of Bill))
        ' Writes every bill in _billList to the bill table, updating rows whose TxnID is already
        ' there and inserting the rest. If sub-tables are enabled, it then rewrites the bills'
        ' linked transactions, expense lines, item lines and item group lines in four separate
        ' passes, in that order. Each pass walks the whole list before the next begins. Nothing
        ' here opens oConnMySQL, so it must already be open, and no transaction is begun here. A
        ' cancel or a failure leaves every row written so far in place.
        Dim mysqlcmd As String = ""
        ' mysqlcmd_part1 holds the statement being built. On inserts, part2 collects the column
        ' list and part3 the matching parameter list, and both are joined into part1 only at the
        ' end. All three strings are shared by every statement in this method, so each block must
        ' reset them before building its own statement.
        Dim mysqlcmd_part1 As String = ""
        ' The UPDATE branch never reads part2. Only the insert statements use it, and each of them
        ' clears it before adding its first column, so a value left over from an earlier statement
        ' is never sent.
        Dim mysqlcmd_part2 As String = ""
        ' In every insert, part3 gets one @name for each name added to part2, in the same order,
        ' so the VALUES list lines up with the column list position by position. A name in one
        ' list without its partner in the other leaves MySQL with a column count that does not
        ' match the value count.
        Dim mysqlcmd_part3 As String = ""
        ' ItemCount is declared once for the whole method and is not reset at the top of each
        ' bill. It is an Object, so the test against 0 further down is late bound and works on
        ' whatever boxed value ExecuteScalar returned.
        Dim ItemCount As Object = 0

        ' These totals add up the line counts of every bill whose row was written without an
        ' exception. Each is passed as the second argument of ChildRecordEvent in its matching
        ' pass below. A bill that failed adds nothing to them, but its lines are still sent,
        ' because the later passes walk the whole _billList again.
        Dim linkedTxnTotalCounter As Int64 = 0
        ' For example, two bills written without error, with 3 and 4 expense lines, leave this at
        ' 7. Each expense line insert in the later pass then reports its progress against 7.
        Dim expenseLineTotalCounter As Int64 = 0
        ' Only the item lines in each bill's own itemLineRetList are added here. The item lines
        ' nested inside group lines are not counted in any of the four totals.
        Dim itemLineTotalCounter As Int64 = 0
        ' Counts group lines only, one per group row, however many nested item lines each group
        ' holds.
        Dim itemGroupLineTotalCounter As Int64 = 0

        ' This Try has no Catch. Per-record errors are caught inside the loops, and anything
        ' thrown outside them reaches the caller. Every Exit Sub on cancel still passes through
        ' the empty Finally.
        Try
            '------------------------------------------------------------------
            'bill
            '------------------------------------------------------------------
            For Each _bill As Bill In _billList
                ' The existence check, the statement build and the execute all sit inside this
                ' Try. A failure in any of them sends control to the Catch and skips the row
                ' counters, the RecordEvent and the line totals for this bill.
                Try
                    ' Raised for each bill before the cancel check, so listeners see this status
                    ' even on the bill where a cancel stops the loop.
                    RaiseEvent StatusEvent("Sending to database: Bill")
                    ' Checked at the top of each bill, so a cancel takes effect between bills.
                    ' Bills already written stay written, and none of the child passes runs.
                    If gCancel Then
                        ' A cancel throws no exception. This event is the only signal listeners
                        ' get that the loop stopped early.
                        RaiseEvent CancelEvent()
                        ' Leaves from inside both the For Each and the Try. The four child passes
                        ' below never start, even for the bills whose rows were already written.
                        Exit Sub
                    End If
                    ' Do I need to update or insert?
                    If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords = True) Then
                        ' Only existence matters, so a count is enough. A TxnID stored more than
                        ' once still gives a count above zero, and the UPDATE below then changes
                        ' every row carrying it.
                        mysqlcmd = "SELECT COUNT(*) " & _
                                   "FROM bill WHERE " & _
                                   "TxnID = @TxnID"
                        ' When the condition above is false, this whole check is skipped, and
                        ' ItemCount keeps 0 from its declaration or the count found for an earlier
                        ' bill. If the condition is false for every bill, ItemCount stays 0 and
                        ' each bill goes down the insert path.
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(mysqlcmd, oConnMySQL)
                        ' The value is bound as given, even when empty, so an empty TxnID is
                        ' looked up like any other text.
                        commandMySQL.Parameters.AddWithValue("@TxnID", _bill.TxnID)
                        ' MySQL returns COUNT(*) as a 64-bit integer, which ItemCount holds boxed.
                        ' This query is built in mysqlcmd, not mysqlcmd_part1. If it throws, for
                        ' example on a closed connection, the Catch below logs mysqlcmd_part1 as
                        ' left by the previous bill.
                        ItemCount = commandMySQL.ExecuteScalar
                    End If

                    ' Any count above zero means the row is updated in place. A count of 0 sends
                    ' the bill down the insert path.
                    If ItemCount > 0 Then
                        ' TimeCreated is the only SET entry appended without a leading comma.
                        ' Every later entry supplies its own comma in front, so TimeCreated must
                        ' stay the first entry. If another column is moved ahead of it, that
                        ' column needs the comma dropped and TimeCreated needs one added.
                        mysqlcmd_part1 = "UPDATE bill Set "
                        '
                        'Insert values into database
                        '
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                        ' Every parameter below is added inside this With block, so each one
                        ' belongs to the command built for this bill alone.
                        With commandMySQL
                            ' The MySQL provider matches parameters to the @names in the statement
                            ' text by name. The order in which they are added below therefore does
                            ' not have to follow the order of the SET list.
                            .Parameters.Clear()

                            ' Convert.ToDateTime also uses the current culture, so the same text
                            ' can give a different date on a machine with another date order. A
                            ' value it cannot read throws before anything is sent, and the Catch
                            ' below skips this bill.
                            If _bill.TimeCreated <> "" Then
                                ' AddWithValue takes the parameter type from the .NET value, so
                                ' this binds a DateTime rather than the original text.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_bill.TimeCreated))
                                ' When TimeCreated is blank, the string stays "UPDATE bill Set "
                                ' and the next entry added starts with its own comma, giving for
                                ' example "UPDATE bill Set ,TimeModified=@TimeModified". The
                                ' Replace after the last SET entry removes that stray comma.
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    "TimeCreated =@TimeCreated"
                            End If
                            ' TimeModified and every other entry that sits inside its If keep the
                            ' stored value when the incoming text is blank. Only the columns whose
                            ' SET entry is appended outside the If are ever cleared to NULL.
                            If _bill.TimeModified <> "" Then
                                ' Convert.ToDateTime turns text that carries a UTC offset into the
                                ' machine's local time. The stored value therefore depends on the
                                ' time zone of the machine running this code.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_bill.TimeModified))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",TimeModified=@TimeModified"
                            End If
                            ' EditSequence is stored as text without any parsing, so the string
                            ' the bill holds is written unchanged. ModRecords fills it from a
                            ' fresh query reply when QuickBooks answers with status 3200.
                            If _bill.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _bill.EditSequence)
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",EditSequence=@EditSequence"
                            End If
                            If _bill.TxnNumber <> "" Then
                                ' Integer.Parse accepts only text that fits a 32-bit signed
                                ' integer. "2147483648" raises an OverflowException and "12.0" a
                                ' FormatException; either way the bill row is not written.
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_bill.TxnNumber))
                                ' TxnNumber is bound as an Int32, while the reference and address
                                ' fields around it are bound as strings.
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",TxnNumber=@TxnNumber"
                            End If
                            ' From here the vendor reference, the vendor address lines, the AP
                            ' account, the currency, RefNumber, the terms and Memo are always part
                            ' of the SET list. A blank incoming value sends DBNull, so the stored
                            ' value is replaced by NULL rather than kept. The dates, amounts,
                            ' flags, EditSequence, TxnNumber, sales tax code, ExternalGUID and
                            ' UserData work the other way: they are written only when non-empty,
                            ' so a blank value leaves the stored column untouched.
                            If _bill.VendorRef_ListID <> "" Then
                                ' The vendor ListID and FullName are handled separately. One of
                                ' them can be stored while the other is set to NULL.
                                .Parameters.AddWithValue("@VendorRef_ListID", _bill.VendorRef_ListID)
                            Else
                                ' Convert.DBNull is DBNull.Value, which the provider sends as SQL
                                ' NULL.
                                .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                            End If
                            ' The SET entry is appended outside the If, so the column is always
                            ' assigned, either the value or DBNull. Moving it inside the If would
                            ' turn a blank value into "keep the stored value" instead of NULL.
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorRef_ListID=@VendorRef_ListID"
                            If _bill.VendorRef_FullName <> "" Then
                                .Parameters.AddWithValue("@VendorRef_FullName", _bill.VendorRef_FullName)
                            Else
                                .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorRef_FullName=@VendorRef_FullName"
                            ' Each of the five address lines follows the same value-or-NULL rule
                            ' on its own. A blank Addr2 clears only that column and leaves the
                            ' Addr1 just sent.
                            If _bill.VendorAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr1", _bill.VendorAddress_Addr1)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Addr1=@VendorAddress_Addr1"
                            If _bill.VendorAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr2", _bill.VendorAddress_Addr2)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Addr2=@VendorAddress_Addr2"
                            If _bill.VendorAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr3", _bill.VendorAddress_Addr3)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Addr3=@VendorAddress_Addr3"
                            If _bill.VendorAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr4", _bill.VendorAddress_Addr4)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Addr4=@VendorAddress_Addr4"
                            If _bill.VendorAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr5", _bill.VendorAddress_Addr5)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Addr5=@VendorAddress_Addr5"
                            ' City, State, PostalCode, Country and Note follow the same rule as
                            ' the address lines. Each entry is always in the SET list, and a blank
                            ' value stores NULL.
                            If _bill.VendorAddress_City <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_City", _bill.VendorAddress_City)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_City=@VendorAddress_City"
                            If _bill.VendorAddress_State <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_State", _bill.VendorAddress_State)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_State=@VendorAddress_State"
                            ' The postal code is passed as text without any conversion, so "01234"
                            ' reaches the database as that exact string.
                            If _bill.VendorAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_PostalCode", _bill.VendorAddress_PostalCode)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                            If _bill.VendorAddress_Country <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Country", _bill.VendorAddress_Country)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Country=@VendorAddress_Country"
                            ' Note is the last of the vendor address entries. As with the others,
                            ' a blank Note stores NULL rather than keeping the old value.
                            If _bill.VendorAddress_Note <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Note", _bill.VendorAddress_Note)
                            Else
                                .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",VendorAddress_Note=@VendorAddress_Note"
                            ' The AP account reference is always in the SET list too. A bill that
                            ' arrives with no AP account therefore clears both stored account
                            ' columns.
                            If _bill.APAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", _bill.APAccountRef_ListID)
                            Else
                                .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",APAccountRef_ListID=@APAccountRef_ListID"
                            If _bill.APAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", _bill.APAccountRef_FullName)
                            Else
                                .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",APAccountRef_FullName=@APAccountRef_FullName"
                            ' Text with a date but no time parses to midnight of that day. Text
                            ' that cannot be read as a date throws here, and the bill row is
                            ' skipped.
                            If _bill.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_bill.TxnDate))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",TxnDate=@TxnDate"
                            End If
                            ' DueDate is written only when present. A blank due date leaves the
                            ' stored one in place; this statement never sets it to NULL.
                            If _bill.DueDate <> "" Then
                                .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_bill.DueDate))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",DueDate=@DueDate"
                            End If
                            ' Convert.ToDecimal parses with the current culture. Under a culture
                            ' whose group separator is "." and decimal separator is ",", the text
                            ' "12.50" reads as 1250, not 12.5. Text it cannot parse at all throws
                            ' a FormatException, and the bill is skipped through the Catch below.
                            If _bill.AmountDue <> "" Then
                                ' Convert.ToDecimal accepts a leading sign and group separators,
                                ' so under a culture such as en-US "-1,250.00" binds as -1250.00.
                                ' Exponent notation such as "1E3" is not accepted and throws.
                                .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(_bill.AmountDue))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",AmountDue=@AmountDue"
                            End If
                            ' The currency reference is always assigned, while ExchangeRate below
                            ' is written only when present. A bill with no currency therefore
                            ' clears both currency columns but leaves any stored rate untouched.
                            If _bill.CurrencyRef_ListID <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", _bill.CurrencyRef_ListID)
                            Else
                                .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",CurrencyRef_ListID=@CurrencyRef_ListID"
                            If _bill.CurrencyRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", _bill.CurrencyRef_FullName)
                            Else
                                .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",CurrencyRef_FullName=@CurrencyRef_FullName"
                            ' ExchangeRate is parsed with the same culture rules as AmountDue. A
                            ' rate that cannot be read skips the whole bill row, not just this
                            ' column.
                            If _bill.ExchangeRate <> "" Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_bill.ExchangeRate))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",ExchangeRate=@ExchangeRate"
                            End If
                            ' Convert.ToBoolean accepts only "true" or "false", in any letter case
                            ' and with surrounding white space. "1", "0" or "yes" throw a
                            ' FormatException, and the whole bill row is skipped.
                            If _bill.ClearExpenseLines <> "" Then
                                .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(_bill.ClearExpenseLines))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",ClearExpenseLines=@ClearExpenseLines"
                            End If
                            ' ClearItemLines follows the same rule as ClearExpenseLines. It is
                            ' written only when present, and its text must read as true or false.
                            If _bill.ClearItemLines <> "" Then
                                .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(_bill.ClearItemLines))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",ClearItemLines=@ClearItemLines"
                            End If
                            ' AmountDueInHomeCurrency is parsed like AmountDue and written only
                            ' when present, so a blank value keeps the stored amount.
                            If _bill.AmountDueInHomeCurrency <> "" Then
                                .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(_bill.AmountDueInHomeCurrency))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",AmountDueInHomeCurrency=@AmountDueInHomeCurrency"
                            End If
                            ' RefNumber is kept as text. A number-like value such as "00042" is
                            ' not parsed, so it keeps its leading zeros, and a blank value stores
                            ' NULL.
                            If _bill.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", _bill.RefNumber)
                            Else
                                .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",RefNumber=@RefNumber"
                            ' The terms ListID and FullName are handled one by one, each sending
                            ' NULL when blank, so either can be cleared without the other.
                            If _bill.TermsRef_ListID <> "" Then
                                .Parameters.AddWithValue("@TermsRef_ListID", _bill.TermsRef_ListID)
                            Else
                                .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",TermsRef_ListID=@TermsRef_ListID"
                            If _bill.TermsRef_FullName <> "" Then
                                .Parameters.AddWithValue("@TermsRef_FullName", _bill.TermsRef_FullName)
                            Else
                                .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",TermsRef_FullName=@TermsRef_FullName"
                            ' The test compares only with "", so a Memo made of spaces counts as
                            ' present and is stored exactly as it is.
                            If _bill.Memo <> "" Then
                                .Parameters.AddWithValue("@Memo", _bill.Memo)
                            Else
                                .Parameters.AddWithValue("@Memo", Convert.DBNull)
                            End If
                            mysqlcmd_part1 = mysqlcmd_part1 & _
                                ",Memo=@Memo"
                            ' IsTaxIncluded uses the same Convert.ToBoolean rule as the Clear
                            ' flags, and a blank value leaves the stored flag alone.
                            If _bill.IsTaxIncluded <> "" Then
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_bill.IsTaxIncluded))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",IsTaxIncluded=@IsTaxIncluded"
                            End If
                            ' Unlike the reference fields above, the sales tax code is written
                            ' only when present, so a blank value leaves the stored one in place.
                            If _bill.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _bill.SalesTaxCodeRef_ListID)
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                            End If
                            If _bill.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _bill.SalesTaxCodeRef_FullName)
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                            End If
                            ' IsPaid is written only when present, so a blank value leaves the
                            ' stored flag as it was.
                            If _bill.IsPaid <> "" Then
                                .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(_bill.IsPaid))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",IsPaid=@IsPaid"
                            End If
                            ' OpenAmount is parsed with Convert.ToDecimal like the other amounts.
                            ' A failure this late still leaves part1 holding every entry built so
                            ' far, and that is what the Catch logs.
                            If _bill.OpenAmount <> "" Then
                                .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(_bill.OpenAmount))
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",OpenAmount=@OpenAmount"
                            End If
                            ' ExternalGUID is stored as text. It is not parsed as a Guid, so
                            ' whatever format the bill holds is written as is.
                            If _bill.ExternalGUID <> "" Then
                                .Parameters.AddWithValue("@ExternalGUID", _bill.ExternalGUID)
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",ExternalGUID=@ExternalGUID"
                            End If
                            ' UserData is written only when non-empty. When gSupportUserDataField
                            ' is True, the existence check above always runs, so a bill with
                            ' UserData updates its existing row rather than inserting a second
                            ' one.
                            If _bill.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _bill.UserData)
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    ",UserData=@UserData"
                            End If
                            ' Replace matches only the exact text "UPDATE bill Set ,", which
                            ' appears only when TimeCreated was blank. The vendor, address,
                            ' account, currency, RefNumber, terms and Memo entries are always
                            ' added, so the SET list still has entries after the Replace, for
                            ' example "UPDATE bill Set
                            ' TimeModified=@TimeModified,EditSequence=...".
                            mysqlcmd_part1 = mysqlcmd_part1.Replace("UPDATE bill Set ,", "UPDATE bill Set ")
                            ' Appending the WHERE last keeps it after the whole SET list, however
                            ' many optional entries were added before it.
                            If _bill.TxnID <> "" Then
                                ' @TxnID is added last, after every SET parameter. The existence
                                ' check bound its own @TxnID on a separate command, so the two
                                ' never clash.
                                .Parameters.AddWithValue("@TxnID", _bill.TxnID)
                                mysqlcmd_part1 = mysqlcmd_part1 & _
                                    " WHERE TxnID=@TxnID"
                            End If
                            ' The command uses the same oConnMySQL as the existence check above.
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            ' CommandText is set only after the Replace and the WHERE, so the
                            ' command runs the finished statement.
                            .CommandText = mysqlcmd_part1
                        End With
                        ' gRowsUpdated counts statements that ran without an exception, whatever
                        ' number of rows each one affected.
                        commandMySQL.ExecuteNonQuery()
                        ' gRowsUpdated is not reset in this method. It goes on from whatever value
                        ' it held before the call.
                        gRowsUpdated = gRowsUpdated + 1

                    Else
                        ' part2 and part3 are cleared for each bill. Otherwise the previous bill's
                        ' column and parameter lists would be carried into this statement.
                        mysqlcmd_part2 = ""
                        mysqlcmd_part3 = ""
                        ' part1 is overwritten, not appended to, so nothing from the previous
                        ' bill's statement or from the UPDATE branch carries over.
                        mysqlcmd_part1 = "INSERT INTO bill ( "
                        '
                        'Insert values into database
                        '
                        commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                        With commandMySQL
                            ' As in the update path, parameters are matched by name. Only part2
                            ' and part3 have to agree in order.
                            .Parameters.Clear()
                            ' TxnID is added without a leading comma in both lists, so it must
                            ' stay the first column. Every later block appends ",Name" to part2
                            ' and ",@Name" to part3 together, which keeps the two lists the same
                            ' length and in the same order.
                            If _bill.TxnID <> "" Then
                                ' TxnID is the value the existence check and every child delete
                                ' below are keyed on. A row inserted without it cannot be found
                                ' again by those lookups under the bill's real TxnID.
                                .Parameters.AddWithValue("@TxnID", _bill.TxnID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    "TxnID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    "@TxnID"
                            End If
                            ' Only non-empty values are inserted; an omitted column takes the
                            ' table's default. Unlike the update path, a blank field is never sent
                            ' as an explicit NULL here.
                            If _bill.TimeCreated <> "" Then
                                ' In the insert, TimeCreated has no special place. Each column
                                ' after TxnID adds its own comma, so any of them can be the first
                                ' one present after TxnID.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_bill.TimeCreated))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",TimeCreated"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@TimeCreated"
                            End If
                            If _bill.TimeModified <> "" Then
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_bill.TimeModified))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",TimeModified"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@TimeModified"
                            End If
                            ' EditSequence goes into the new row as text when present, and the
                            ' column keeps its default when blank.
                            If _bill.EditSequence <> "" Then
                                .Parameters.AddWithValue("@EditSequence", _bill.EditSequence)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",EditSequence"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@EditSequence"
                            End If
                            If _bill.TxnNumber <> "" Then
                                ' Integer.Parse accepts a leading sign and surrounding white
                                ' space, so " 42 " binds as 42. A failure here leaves part1 at
                                ' "INSERT INTO bill ( " for the log.
                                .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_bill.TxnNumber))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",TxnNumber"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@TxnNumber"
                            End If
                            ' On insert, a blank vendor ListID leaves the column out, whereas the
                            ' update path sends NULL. The two paths give different results for the
                            ' same blank input only when the table's default is something other
                            ' than NULL.
                            If _bill.VendorRef_ListID <> "" Then
                                .Parameters.AddWithValue("@VendorRef_ListID", _bill.VendorRef_ListID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorRef_ListID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorRef_ListID"
                            End If
                            If _bill.VendorRef_FullName <> "" Then
                                .Parameters.AddWithValue("@VendorRef_FullName", _bill.VendorRef_FullName)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorRef_FullName"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorRef_FullName"
                            End If
                            ' The AP account ListID and FullName are tested one by one, so either
                            ' can be inserted without the other.
                            If _bill.APAccountRef_ListID <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_ListID", _bill.APAccountRef_ListID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",APAccountRef_ListID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@APAccountRef_ListID"
                            End If
                            If _bill.APAccountRef_FullName <> "" Then
                                .Parameters.AddWithValue("@APAccountRef_FullName", _bill.APAccountRef_FullName)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",APAccountRef_FullName"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@APAccountRef_FullName"
                            End If
                            ' TxnDate is parsed with Convert.ToDateTime under the current culture,
                            ' as in the update path.
                            If _bill.TxnDate <> "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_bill.TxnDate))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",TxnDate"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@TxnDate"
                            End If
                            If _bill.DueDate <> "" Then
                                .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_bill.DueDate))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",DueDate"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@DueDate"
                            End If
                            ' AmountDue is parsed with the current culture, as in the update path.
                            ' A value it cannot read ends this bill's insert before anything is
                            ' sent.
                            If _bill.AmountDue <> "" Then
                                .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(_bill.AmountDue))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",AmountDue"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@AmountDue"
                            End If
                            ' On insert, the currency reference is left out when blank. It is not
                            ' sent as NULL the way the update path sends it.
                            If _bill.CurrencyRef_ListID <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_ListID", _bill.CurrencyRef_ListID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",CurrencyRef_ListID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@CurrencyRef_ListID"
                            End If
                            If _bill.CurrencyRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CurrencyRef_FullName", _bill.CurrencyRef_FullName)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",CurrencyRef_FullName"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@CurrencyRef_FullName"
                            End If
                            ' ExchangeRate is written only when present, as in the update path.
                            If _bill.ExchangeRate <> "" Then
                                .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_bill.ExchangeRate))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",ExchangeRate"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@ExchangeRate"
                            End If
                            ' Only text that reads as true or false is accepted here. Anything
                            ' else throws, and the bill row is not inserted.
                            If _bill.ClearExpenseLines <> "" Then
                                .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(_bill.ClearExpenseLines))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",ClearExpenseLines"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@ClearExpenseLines"
                            End If
                            If _bill.ClearItemLines <> "" Then
                                .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(_bill.ClearItemLines))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",ClearItemLines"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@ClearItemLines"
                            End If
                            ' AmountDueInHomeCurrency follows the same decimal rules as AmountDue.
                            If _bill.AmountDueInHomeCurrency <> "" Then
                                .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(_bill.AmountDueInHomeCurrency))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",AmountDueInHomeCurrency"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@AmountDueInHomeCurrency"
                            End If
                            ' RefNumber is inserted as text without parsing.
                            If _bill.RefNumber <> "" Then
                                .Parameters.AddWithValue("@RefNumber", _bill.RefNumber)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",RefNumber"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@RefNumber"
                            End If
                            If _bill.TermsRef_ListID <> "" Then
                                .Parameters.AddWithValue("@TermsRef_ListID", _bill.TermsRef_ListID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",TermsRef_ListID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@TermsRef_ListID"
                            End If
                            If _bill.TermsRef_FullName <> "" Then
                                .Parameters.AddWithValue("@TermsRef_FullName", _bill.TermsRef_FullName)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",TermsRef_FullName"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@TermsRef_FullName"
                            End If
                            ' Memo is inserted only when non-empty, so a blank memo takes the
                            ' column default rather than an explicit NULL.
                            If _bill.Memo <> "" Then
                                .Parameters.AddWithValue("@Memo", _bill.Memo)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",Memo"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@Memo"
                            End If
                            ' IsTaxIncluded goes through Convert.ToBoolean as in the update path.
                            If _bill.IsTaxIncluded <> "" Then
                                .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_bill.IsTaxIncluded))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",IsTaxIncluded"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@IsTaxIncluded"
                            End If
                            ' The sales tax code is inserted only when present. The update path
                            ' treats it the same way.
                            If _bill.SalesTaxCodeRef_ListID <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _bill.SalesTaxCodeRef_ListID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",SalesTaxCodeRef_ListID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@SalesTaxCodeRef_ListID"
                            End If
                            If _bill.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _bill.SalesTaxCodeRef_FullName)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",SalesTaxCodeRef_FullName"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@SalesTaxCodeRef_FullName"
                            End If
                            ' IsPaid is inserted only when present. Its text must read as true or
                            ' false.
                            If _bill.IsPaid <> "" Then
                                .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(_bill.IsPaid))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",IsPaid"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@IsPaid"
                            End If
                            ' The address columns come after IsPaid here but before APAccountRef
                            ' in the UPDATE. Only the column list and the parameter list of this
                            ' one statement have to stay aligned with each other.
                            If _bill.VendorAddress_Addr1 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr1", _bill.VendorAddress_Addr1)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Addr1"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Addr1"
                            End If
                            If _bill.VendorAddress_Addr2 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr2", _bill.VendorAddress_Addr2)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Addr2"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Addr2"
                            End If
                            If _bill.VendorAddress_Addr3 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr3", _bill.VendorAddress_Addr3)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Addr3"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Addr3"
                            End If
                            If _bill.VendorAddress_Addr4 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr4", _bill.VendorAddress_Addr4)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Addr4"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Addr4"
                            End If
                            If _bill.VendorAddress_Addr5 <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Addr5", _bill.VendorAddress_Addr5)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Addr5"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Addr5"
                            End If
                            If _bill.VendorAddress_City <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_City", _bill.VendorAddress_City)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_City"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_City"
                            End If
                            If _bill.VendorAddress_State <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_State", _bill.VendorAddress_State)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_State"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_State"
                            End If
                            If _bill.VendorAddress_PostalCode <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_PostalCode", _bill.VendorAddress_PostalCode)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_PostalCode"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_PostalCode"
                            End If
                            If _bill.VendorAddress_Country <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Country", _bill.VendorAddress_Country)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Country"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Country"
                            End If
                            If _bill.VendorAddress_Note <> "" Then
                                .Parameters.AddWithValue("@VendorAddress_Note", _bill.VendorAddress_Note)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",VendorAddress_Note"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@VendorAddress_Note"
                            End If
                            ' OpenAmount comes after the address columns here. Its parameter name
                            ' matches its column name, as every entry in this statement does.
                            If _bill.OpenAmount <> "" Then
                                .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(_bill.OpenAmount))
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",OpenAmount"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@OpenAmount"
                            End If
                            ' ExternalGUID is inserted as plain text.
                            If _bill.ExternalGUID <> "" Then
                                .Parameters.AddWithValue("@ExternalGUID", _bill.ExternalGUID)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",ExternalGUID"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@ExternalGUID"
                            End If
                            ' In ModRecords' refresh path, the first bill of the list gets
                            ' gUserData before SendResponseToDatabase is called, so that bill
                            ' carries this column whenever gUserData is non-empty.
                            If _bill.UserData <> "" Then
                                .Parameters.AddWithValue("@UserData", _bill.UserData)
                                mysqlcmd_part2 = mysqlcmd_part2 & _
                                    ",UserData"
                                mysqlcmd_part3 = mysqlcmd_part3 & _
                                    ",@UserData"
                            End If
                            ' With only TxnID and Memo set, the statement reads "INSERT INTO bill
                            ' ( TxnID,Memo ) VALUES ( @TxnID,@Memo )". If TxnID is blank, the list
                            ' starts with the comma of the next column present.
                            mysqlcmd_part1 = mysqlcmd_part1 & mysqlcmd_part2 & " ) VALUES ( " & mysqlcmd_part3 & " )"
                            ' The statement is complete only after the join above, so the
                            ' connection, type and text are set last.
                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            .CommandText = mysqlcmd_part1
                        End With
                        ' A statement the database rejects, such as one breaking a unique key if
                        ' the table has one, throws here. gRowsAdded then stays as it was, and the
                        ' Catch logs the full statement.
                        commandMySQL.ExecuteNonQuery()
                        ' Counted only after the insert ran without an exception.
                        gRowsAdded = gRowsAdded + 1
                    End If
                    ' The first argument is inserts plus updates so far, measured against
                    ' gtotalRecord. A bill that failed moves neither count, so the figure can end
                    ' below gtotalRecord.
                    RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                    ' Reached only when the bill row was written. The four totals that follow are
                    ' the denominators for the child progress reports.
                    linkedTxnTotalCounter = linkedTxnTotalCounter + _bill.linkedTxnList.Count
                    expenseLineTotalCounter = expenseLineTotalCounter + _bill.expenseLineRetList.Count
                    ' itemLineRetList here is the bill's own list. The nested lists inside its
                    ' group lines add nothing to this total.
                    itemLineTotalCounter = itemLineTotalCounter + _bill.itemLineRetList.Count
                    itemGroupLineTotalCounter = itemGroupLineTotalCounter + _bill.itemGroupLineRetList.Count

                Catch ex As Exception
                    ' mysqlcmd_part1 holds whatever had been built when the exception struck. That
                    ' is the whole statement if the database rejected it, or a partial SET list if
                    ' a conversion failed midway through the UPDATE. If a conversion failed on the
                    ' insert path, it holds only "INSERT INTO bill ( ". The loop then carries on
                    ' with the next bill.
                    glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & _bill.TxnID & ". " & mysqlcmd_part1 & " " & ex.Message, gMyName, False)
                    ' Logged under TableNameQB with the bill's TxnID, so each failed bill leaves
                    ' one entry while the run carries on.
                    NewError(TableNameQB, "Populating MySQL Server db", ex.Message, _bill.TxnID)
                End Try
            Next

            '------------------------------------------------------------------------------------------------------------
            'linkedTxnList
            '------------------------------------------------------------------------------------------------------------
            If gSupportSubTablesPopulate = True Then
                ' Child tables are touched only when gSupportSubTablesPopulate is True; otherwise
                ' nothing is deleted from or inserted into them. None of the four passes has a
                ' per-bill Try. An exception raised outside a line's own Try, such as one from
                ' DeleteChildRecordFromDB or from reading Count on the list, leaves the method
                ' through the Finally and skips every remaining bill and pass.
                For Each _bill As Bill In _billList
                    'Skip if no records
                    If _bill.linkedTxnList.Count <= 0 Then
                        ' The DeleteChildRecordFromDB call below is skipped together with the
                        ' inserts. A bill whose linked-transaction list is empty therefore keeps
                        ' whatever linkedtxnret rows were already stored for it.
                        Continue For
                    End If
                    ' Cancel is checked once per bill, before its delete. A cancel never falls
                    ' between a bill's delete and its inserts; it only stops bills not yet
                    ' reached. Rows written by the bill loop and by earlier passes stay as they
                    ' are.
                    If gCancel Then
                        ' A cancel here leaves the bill rows, and any linked transaction rows from
                        ' earlier bills, in place. The expense, item and group passes do not
                        ' start.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' This call comes before any insert for this bill and is given the table name
                    ' and the bill's TxnID. Swapping the order would make the delete remove the
                    ' lines just written.
                    DeleteChildRecordFromDB("linkedtxnret", _bill.TxnID)
                    ' ChildTableEvent with the table name opens child progress for this bill. The
                    ' call with "" after the loop closes it.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' Raised once per bill in this pass, not once per line.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' _counter restarts at 0 for every bill, so the first argument of
                    ' ChildRecordEvent counts lines within this bill only, while the second is the
                    ' total across bills.
                    Dim _counter As Int64 = 0
                    ' Lines are inserted in list order, and _counter follows that order.
                    For Each _linkedTxn As LinkedTxn In _bill.linkedTxnList
                        Try
                            _counter = _counter + 1
                            ' Raised before the insert, so a line that then fails is still counted
                            ' in the progress.
                            RaiseEvent ChildRecordEvent(_counter, linkedTxnTotalCounter)
                            ' The three strings still hold the previous statement. Clearing part2
                            ' and part3 first keeps the new column list from starting with old
                            ' names.
                            mysqlcmd_part2 = ""
                            mysqlcmd_part3 = ""
                            mysqlcmd_part1 = "INSERT INTO linkedtxnret ( "
                            '
                            'Insert values into database
                            '
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            ' A new command for each line keeps its parameters apart, so nothing
                            ' bound for one line reaches the next.
                            With commandMySQL
                                .Parameters.Clear()

                                ' Same rule as the bill insert: the first column goes in without a
                                ' comma, so TxnID must stay first in both lists.
                                If _linkedTxn.TxnID <> "" Then
                                    ' This is the linked transaction's own TxnID, the same value
                                    ' the Catch below logs for a failed line.
                                    .Parameters.AddWithValue("@TxnID", _linkedTxn.TxnID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        "TxnID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        "@TxnID"
                                End If
                                ' TxnType is stored as text. ModRecords reads the same field and
                                ' collects the TxnIDs whose TxnType is "PurchaseOrder" into
                                ' gTxnBillLinkedIDKEY.
                                If _linkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", _linkedTxn.TxnType)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",TxnType"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@TxnType"
                                End If
                                ' The linked date is parsed with the current culture, like the
                                ' bill's dates. Text it cannot read throws, and only this line is
                                ' lost.
                                If _linkedTxn.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_linkedTxn.TxnDate))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",TxnDate"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@TxnDate"
                                End If
                                If _linkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _linkedTxn.RefNumber)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",RefNumber"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@RefNumber"
                                End If
                                ' LinkType is stored as text when present. It is not checked
                                ' against any set of values.
                                If _linkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _linkedTxn.LinkType)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",LinkType"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@LinkType"
                                End If
                                ' A linked amount that Convert.ToDecimal cannot read throws before
                                ' the insert runs, so only this line is lost.
                                If _linkedTxn.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_linkedTxn.Amount))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Amount"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Amount"
                                End If
                                ' PARENT_IDKEY is written only when set. The value comes from the
                                ' linked transaction object itself, not from the bill being looped
                                ' over.
                                If _linkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _linkedTxn.PARENT_IDKEY)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",PARENT_IDKEY"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset SeqNum and leaves the column out. Any other
                                ' value, 0 included, is written and passed as its string form.
                                If _linkedTxn.SeqNum <> -1 Then
                                    ' SeqNum is converted with ToString, so the parameter holds a
                                    ' string such as "3" rather than an integer.
                                    .Parameters.AddWithValue("@SeqNum", _linkedTxn.SeqNum.ToString)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SeqNum"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SeqNum"
                                End If
                                ' With every field set, both lists name eight entries, from TxnID
                                ' through SeqNum, in the same order.
                                mysqlcmd_part1 = mysqlcmd_part1 & mysqlcmd_part2 & " ) VALUES ( " & mysqlcmd_part3 & " )"
                                ' The same open connection is used for every child insert.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = mysqlcmd_part1
                            End With

                            ' Runs once per linked transaction. Child inserts that succeed are not
                            ' counted anywhere.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            ' The entry is logged under the linked transaction's own TxnID. Only
                            ' this line is lost; the loop goes on with the next one.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & _linkedTxn.TxnID & ". " & mysqlcmd_part1 & " " & ex.Message, gMyName, False)
                            ' Filed under "LinkedTxn" rather than TableNameQB, so child failures
                            ' can be told apart from bill failures.
                            NewError("LinkedTxn", "Populating MySQL Server db", ex.Message, _linkedTxn.TxnID)
                        End Try
                    Next

                    ' Closes the child progress opened above for this bill.
                    RaiseEvent ChildTableEvent("")
                Next

                '------------------------------------------------------------------------------------------------------------
                'ExpenseLineRetList
                '------------------------------------------------------------------------------------------------------------
                For Each _bill As Bill In _billList
                    'Skip if no records
                    If _bill.expenseLineRetList.Count <= 0 Then
                        ' As in the linked-transaction pass, the delete is skipped for a bill with
                        ' no expense lines, so any expenselineret rows already stored for it
                        ' remain.
                        Continue For
                    End If
                    ' The whole linked transaction pass has already finished for every bill by the
                    ' time this check first runs. A cancel here keeps all of its rows.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The delete runs first, keyed on the bill's TxnID, and then every expense
                    ' line of this bill is inserted.
                    DeleteChildRecordFromDB("expenselineret", _bill.TxnID)
                    ' Listeners get "ExpenseLineRet" as the child table name. The call with ""
                    ' after the loop clears it.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' Restarts at 0 for each bill. With bills of 3 and 4 lines, the events run 1
                    ' to 3 and then 1 to 4, each against a total of 7.
                    Dim _counter As Int64 = 0
                    ' Expense lines are inserted in list order for this bill, after its stored
                    ' rows were deleted above.
                    For Each _expenseLineRet As ExpenseLineRet In _bill.expenseLineRetList
                        Try
                            _counter = _counter + 1
                            ' Raised before each insert, with the running count for this bill
                            ' against the expense-line total.
                            RaiseEvent ChildRecordEvent(_counter, expenseLineTotalCounter)
                            ' part2 and part3 are cleared for every expense line. Otherwise the
                            ' previous line's columns would be carried into this insert.
                            mysqlcmd_part2 = ""
                            mysqlcmd_part3 = ""
                            mysqlcmd_part1 = "INSERT INTO expenselineret ( "
                            '
                            'Insert values into database
                            '
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID has no leading comma, so it has to remain the first
                                ' column in both lists.
                                If _expenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID identifies the expense line, and the Catch logs
                                    ' it. It is the only column added without a leading comma.
                                    .Parameters.AddWithValue("@TxnLineID", _expenseLineRet.TxnLineID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        "TxnLineID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        "@TxnLineID"
                                End If
                                ' The account ListID and FullName are tested one by one, so either
                                ' can be stored without the other.
                                If _expenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", _expenseLineRet.AccountRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",AccountRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@AccountRef_ListID"
                                End If
                                If _expenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", _expenseLineRet.AccountRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",AccountRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@AccountRef_FullName"
                                End If
                                If _expenseLineRet.Amount <> "" Then
                                    ' The amount is parsed with the current culture. A value it
                                    ' cannot read throws, and only this expense line is lost.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_expenseLineRet.Amount))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Amount"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Amount"
                                End If
                                ' Memo is stored only when non-empty. A Memo of spaces counts as
                                ' present.
                                If _expenseLineRet.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", _expenseLineRet.Memo)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Memo"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Memo"
                                End If
                                ' The customer reference pair is optional, and each half is tested
                                ' alone.
                                If _expenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _expenseLineRet.CustomerRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomerRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomerRef_ListID"
                                End If
                                If _expenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _expenseLineRet.CustomerRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomerRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomerRef_FullName"
                                End If
                                ' The class reference pair follows the same rule as the customer
                                ' pair.
                                If _expenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _expenseLineRet.ClassRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ClassRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ClassRef_ListID"
                                End If
                                If _expenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _expenseLineRet.ClassRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ClassRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ClassRef_FullName"
                                End If
                                ' The line's sales tax code is written only when present.
                                If _expenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _expenseLineRet.SalesTaxCodeRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesTaxCodeRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesTaxCodeRef_ListID"
                                End If
                                If _expenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _expenseLineRet.SalesTaxCodeRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesTaxCodeRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored as text, without any check against a
                                ' set of values.
                                If _expenseLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", _expenseLineRet.BillableStatus)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",BillableStatus"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@BillableStatus"
                                End If
                                ' The sales rep pair is optional, and each half is tested alone.
                                If _expenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _expenseLineRet.SalesRepRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesRepRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesRepRef_ListID"
                                End If
                                If _expenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _expenseLineRet.SalesRepRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesRepRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesRepRef_FullName"
                                End If
                                ' Each of the fifteen custom fields is optional on its own. A line
                                ' with only CustomField7 set adds just ",CustomField7" and
                                ' ",@CustomField7" to the lists.
                                If _expenseLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _expenseLineRet.CustomField1)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField1"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField1"
                                End If
                                If _expenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _expenseLineRet.CustomField2)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField2"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField2"
                                End If
                                If _expenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _expenseLineRet.CustomField3)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField3"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField3"
                                End If
                                If _expenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _expenseLineRet.CustomField4)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField4"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField4"
                                End If
                                If _expenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _expenseLineRet.CustomField5)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField5"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField5"
                                End If
                                If _expenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _expenseLineRet.CustomField6)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField6"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField6"
                                End If
                                If _expenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _expenseLineRet.CustomField7)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField7"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField7"
                                End If
                                If _expenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _expenseLineRet.CustomField8)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField8"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField8"
                                End If
                                If _expenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _expenseLineRet.CustomField9)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField9"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField9"
                                End If
                                If _expenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _expenseLineRet.CustomField10)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField10"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField10"
                                End If
                                If _expenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _expenseLineRet.CustomField11)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField11"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField11"
                                End If
                                If _expenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _expenseLineRet.CustomField12)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField12"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField12"
                                End If
                                If _expenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _expenseLineRet.CustomField13)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField13"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField13"
                                End If
                                If _expenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _expenseLineRet.CustomField14)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField14"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField14"
                                End If
                                If _expenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _expenseLineRet.CustomField15)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField15"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the expense line itself and is written
                                ' only when set.
                                If _expenseLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _expenseLineRet.PARENT_IDKEY)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",PARENT_IDKEY"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@PARENT_IDKEY"
                                End If
                                ' -1 means SeqNum is unset and the column is left to its default.
                                ' Other values are sent as their string form.
                                If _expenseLineRet.SeqNum <> -1 Then
                                    ' Sent as a string such as "2", as in the linked transaction
                                    ' pass.
                                    .Parameters.AddWithValue("@SeqNum", _expenseLineRet.SeqNum.ToString)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SeqNum"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SeqNum"
                                End If
                                ' With only TxnLineID and Amount set, this gives "INSERT INTO
                                ' expenselineret ( TxnLineID,Amount ) VALUES ( @TxnLineID,@Amount
                                ' )".
                                mysqlcmd_part1 = mysqlcmd_part1 & mysqlcmd_part2 & " ) VALUES ( " & mysqlcmd_part3 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = mysqlcmd_part1
                            End With

                            ' Runs once per expense line. A failure is caught below, and the loop
                            ' goes on with the next line.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            ' Logged by the line's TxnLineID. One failing expense line does not
                            ' stop the remaining lines of the bill.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnLineID:" & _expenseLineRet.TxnLineID & ". " & mysqlcmd_part1 & " " & ex.Message, gMyName, False)
                            ' Filed under "ExpenseLineRet", keyed by the line's TxnLineID.
                            NewError("ExpenseLineRet", "Populating MySQL Server db", ex.Message, _expenseLineRet.TxnLineID)
                        End Try
                    Next

                    ' Raised after every expense line of the bill has been tried, whether or not
                    ' any of them failed.
                    RaiseEvent ChildTableEvent("")
                Next

                '------------------------------------------------------------------------------------------------------------
                'ItemLineRetList
                '------------------------------------------------------------------------------------------------------------
                For Each _bill As Bill In _billList
                    'Skip if no records
                    If _bill.itemLineRetList.Count <= 0 Then
                        ' A bill with no item lines of its own skips both the delete and the
                        ' inserts, so itemlineret rows already stored under its TxnID remain.
                        Continue For
                    End If
                    ' By this point the linked transaction and expense passes have finished for
                    ' every bill. A cancel here keeps their rows.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' This delete is keyed on the bill's TxnID and runs in this pass, before the
                    ' item group pass. The group pass writes further itemlineret rows for the
                    ' lines inside each group, using its own delete keyed on the group's
                    ' TxnLineID.
                    DeleteChildRecordFromDB("itemlineret", _bill.TxnID)
                    ' Listeners get "ItemLineRet" as the child table name until the call with ""
                    ' below.
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    ' Restarts at 0 for each bill, while the second event argument stays at the
                    ' item line total across all bills.
                    Dim _counter As Int64 = 0
                    ' Only the bill's direct item lines are walked here. The lines inside its
                    ' groups are inserted by the group pass.
                    For Each _itemLineRet As ItemLineRet In _bill.itemLineRetList
                        Try
                            _counter = _counter + 1
                            ' The second argument is the item-line total across all bills, summed
                            ' in the bill loop.
                            RaiseEvent ChildRecordEvent(_counter, itemLineTotalCounter)
                            ' part2 and part3 are cleared for every item line before its lists are
                            ' built.
                            mysqlcmd_part2 = ""
                            mysqlcmd_part3 = ""
                            mysqlcmd_part1 = "INSERT INTO itemlineret ( "
                            '
                            'Insert values into database
                            '
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column added without a leading comma, so
                                ' it has to stay first.
                                If _itemLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _itemLineRet.TxnLineID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        "TxnLineID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        "@TxnLineID"
                                End If
                                ' ModRecords collects the non-empty ItemRef_ListID of these lines
                                ' into gTxnLineItemIDKEY before calling SendResponseToDatabase.
                                ' This pass only stores the value.
                                If _itemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _itemLineRet.ItemRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ItemRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ItemRef_ListID"
                                End If
                                If _itemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _itemLineRet.ItemRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ItemRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ItemRef_FullName"
                                End If
                                ' The sales rep pair is optional, and each half is tested alone.
                                If _itemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _itemLineRet.SalesRepRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesRepRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesRepRef_ListID"
                                End If
                                If _itemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _itemLineRet.SalesRepRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesRepRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesRepRef_FullName"
                                End If
                                ' The inventory site ListID and FullName are tested one by one.
                                If _itemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _itemLineRet.InvSiteRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",InvSiteRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@InvSiteRef_ListID"
                                End If
                                If _itemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _itemLineRet.InvSiteRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",InvSiteRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@InvSiteRef_FullName"
                                End If
                                ' The site location pair follows the same rule as the site pair.
                                If _itemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _itemLineRet.InvSiteLocRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",InvSiteLocRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@InvSiteLocRef_ListID"
                                End If
                                If _itemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _itemLineRet.InvSiteLocRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",InvSiteLocRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber is stored as text when present.
                                If _itemLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", _itemLineRet.SerialNumber)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SerialNumber"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SerialNumber"
                                End If
                                ' LotNumber is stored as text when present.
                                If _itemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _itemLineRet.LotNumber)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",LotNumber"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@LotNumber"
                                End If
                                ' Desc is stored in the Description column under the parameter
                                ' @Description; DESC is a reserved word in MySQL.
                                If _itemLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", _itemLineRet.Desc)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Description"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Description"
                                End If
                                If _itemLineRet.Quantity <> "" Then
                                    ' Quantity, Cost and Amount go through Convert.ToDecimal with
                                    ' the current culture. A value it cannot read throws, and only
                                    ' this line is lost.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemLineRet.Quantity))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Quantity"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Quantity"
                                End If
                                ' UnitOfMeasure is stored as text. It is not checked against the
                                ' override set below.
                                If _itemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _itemLineRet.UnitOfMeasure)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",UnitOfMeasure"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@UnitOfMeasure"
                                End If
                                ' The override unit-of-measure set pair is optional, and each half
                                ' is tested alone.
                                If _itemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemLineRet.OverrideUOMSetRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",OverrideUOMSetRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@OverrideUOMSetRef_ListID"
                                End If
                                If _itemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemLineRet.OverrideUOMSetRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",OverrideUOMSetRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@OverrideUOMSetRef_FullName"
                                End If
                                If _itemLineRet.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_itemLineRet.Cost))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Cost"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Cost"
                                End If
                                If _itemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_itemLineRet.Amount))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Amount"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Amount"
                                End If
                                ' The customer, class and sales tax pairs below each follow the
                                ' same rule: a half is written only when it is non-empty.
                                If _itemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _itemLineRet.CustomerRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomerRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomerRef_ListID"
                                End If
                                If _itemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _itemLineRet.CustomerRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomerRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomerRef_FullName"
                                End If
                                If _itemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _itemLineRet.ClassRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ClassRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ClassRef_ListID"
                                End If
                                If _itemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _itemLineRet.ClassRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ClassRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ClassRef_FullName"
                                End If
                                If _itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _itemLineRet.SalesTaxCodeRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesTaxCodeRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesTaxCodeRef_ListID"
                                End If
                                If _itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _itemLineRet.SalesTaxCodeRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SalesTaxCodeRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored as text when present.
                                If _itemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", _itemLineRet.BillableStatus)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",BillableStatus"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are written only when present;
                                ' otherwise the columns take their defaults.
                                If _itemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", _itemLineRet.LinkedTxnID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",LinkedTxnID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@LinkedTxnID"
                                End If
                                If _itemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", _itemLineRet.LinkedTxnLineID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",LinkedTxnLineID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@LinkedTxnLineID"
                                End If
                                ' The fifteen custom fields are each optional, as in the expense
                                ' line pass.
                                If _itemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _itemLineRet.CustomField1)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField1"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField1"
                                End If
                                If _itemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _itemLineRet.CustomField2)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField2"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField2"
                                End If
                                If _itemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _itemLineRet.CustomField3)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField3"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField3"
                                End If
                                If _itemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _itemLineRet.CustomField4)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField4"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField4"
                                End If
                                If _itemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _itemLineRet.CustomField5)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField5"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField5"
                                End If
                                If _itemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _itemLineRet.CustomField6)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField6"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField6"
                                End If
                                If _itemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _itemLineRet.CustomField7)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField7"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField7"
                                End If
                                If _itemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _itemLineRet.CustomField8)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField8"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField8"
                                End If
                                If _itemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _itemLineRet.CustomField9)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField9"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField9"
                                End If
                                If _itemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _itemLineRet.CustomField10)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField10"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField10"
                                End If
                                If _itemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _itemLineRet.CustomField11)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField11"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField11"
                                End If
                                If _itemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _itemLineRet.CustomField12)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField12"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField12"
                                End If
                                If _itemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _itemLineRet.CustomField13)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField13"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField13"
                                End If
                                If _itemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _itemLineRet.CustomField14)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField14"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField14"
                                End If
                                If _itemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _itemLineRet.CustomField15)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField15"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the item line itself and is written only
                                ' when set.
                                If _itemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemLineRet.PARENT_IDKEY)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",PARENT_IDKEY"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when the property is
                                ' non-empty. This pass writes the item lines from the bill's own
                                ' list; the item lines inside a group go through the group pass
                                ' below.
                                If _itemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _itemLineRet.GroupPARENT_IDKEY)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",GroupPARENT_IDKEY"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out. Any other value is sent as its string
                                ' form.
                                If _itemLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemLineRet.SeqNum.ToString)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SeqNum"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SeqNum"
                                End If
                                ' With TxnLineID, ItemRef_ListID and Quantity set, this gives
                                ' "INSERT INTO itemlineret ( TxnLineID,ItemRef_ListID,Quantity )
                                ' VALUES ( @TxnLineID,@ItemRef_ListID,@Quantity )".
                                mysqlcmd_part1 = mysqlcmd_part1 & mysqlcmd_part2 & " ) VALUES ( " & mysqlcmd_part3 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = mysqlcmd_part1
                            End With

                            ' Runs once per direct item line. A failure is caught below, and the
                            ' next line is still tried.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            ' The entry carries the item line's TxnLineID and the statement text
                            ' as built when the failure struck.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnID:" & _itemLineRet.TxnLineID & ". " & mysqlcmd_part1 & " " & ex.Message, gMyName, False)
                            ' One entry per failing item line; the rest of the bill's item lines
                            ' are still tried.
                            NewError("ItemLineRet", "Populating MySQL Server db", ex.Message, _itemLineRet.TxnLineID)
                        End Try
                    Next
                    ' Raised after every direct item line of this bill has been tried.
                    RaiseEvent ChildTableEvent("")
                Next

                '------------------------------------------------------------------------------------------------------------
                'ItemGroupLineRetList
                '------------------------------------------------------------------------------------------------------------
                For Each _bill As Bill In _billList
                    'Skip if no records
                    If _bill.itemGroupLineRetList.Count <= 0 Then
                        ' A bill with no group lines skips both the delete and the inserts, so its
                        ' stored itemgrouplineret rows remain.
                        Continue For
                    End If
                    ' A bill with group lines but no direct item lines was skipped by the item
                    ' line pass, yet still reaches this point, because each pass checks only its
                    ' own list.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Keyed on the bill's TxnID and run before any group row of this bill is
                    ' inserted.
                    DeleteChildRecordFromDB("itemgrouplineret", _bill.TxnID)
                    ' Listeners get "ItemGroupLine" as the child table name for the whole group
                    ' pass of this bill, including the nested item line inserts.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    ' Restarts at 0 for each bill and counts group lines only.
                    Dim _counter As Int64 = 0
                    ' Each group is written as its own row first, then its nested item lines.
                    For Each _itemGroupLineRet As ItemGroupLineRet In _bill.itemGroupLineRetList
                        ' One Try covers the group row, the DeleteChildRecordFromDB call for its
                        ' nested lines and every nested insert. A failure anywhere in that chain
                        ' stops the rest of this group and logs it under the group's TxnLineID,
                        ' then moves on to the next group. Rows already inserted before the
                        ' failure stay in place.
                        Try
                            _counter = _counter + 1
                            ' The progress counts group lines only. The item lines inserted inside
                            ' each group raise no ChildRecordEvent.
                            RaiseEvent ChildRecordEvent(_counter, itemGroupLineTotalCounter)
                            ' part2 and part3 are cleared before each group row is built. The
                            ' nested loop below clears them again for every nested line.
                            mysqlcmd_part2 = ""
                            mysqlcmd_part3 = ""
                            mysqlcmd_part1 = "INSERT INTO itemgrouplineret ( "
                            '
                            'Insert values into database
                            '
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' The group's TxnLineID is also the key passed to the nested item
                                ' line delete below.
                                If _itemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _itemGroupLineRet.TxnLineID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        "TxnLineID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        "@TxnLineID"
                                End If
                                ' The group row can carry an item reference pair as well as the
                                ' group reference pair below, and each half is tested alone.
                                If _itemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _itemGroupLineRet.ItemRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ItemRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ItemRef_ListID"
                                End If
                                If _itemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _itemGroupLineRet.ItemRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ItemRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ItemRef_FullName"
                                End If
                                ' The item group reference ListID and FullName are tested one by
                                ' one.
                                If _itemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _itemGroupLineRet.ItemGroupRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ItemGroupRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ItemGroupRef_ListID"
                                End If
                                If _itemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _itemGroupLineRet.ItemGroupRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",ItemGroupRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@ItemGroupRef_FullName"
                                End If
                                If _itemGroupLineRet.Desc <> "" Then
                                    ' Desc goes to the Description column here as well, for the
                                    ' same reason as in the item line pass.
                                    .Parameters.AddWithValue("@Description", _itemGroupLineRet.Desc)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Description"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Description"
                                End If
                                ' The group quantity is parsed with Convert.ToDecimal. If that
                                ' fails, the whole group, including its nested lines, is skipped.
                                If _itemGroupLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemGroupLineRet.Quantity))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",Quantity"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@Quantity"
                                End If
                                ' UnitOfMeasure on the group row is stored as text when present.
                                If _itemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _itemGroupLineRet.UnitOfMeasure)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",UnitOfMeasure"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@UnitOfMeasure"
                                End If
                                If _itemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemGroupLineRet.OverrideUOMSetRef_ListID)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",OverrideUOMSetRef_ListID"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@OverrideUOMSetRef_ListID"
                                End If
                                If _itemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemGroupLineRet.OverrideUOMSetRef_FullName)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",OverrideUOMSetRef_FullName"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@OverrideUOMSetRef_FullName"
                                End If
                                If _itemGroupLineRet.TotalAmount <> "" Then
                                    ' TotalAmount goes through Convert.ToDecimal; if it fails, the
                                    ' group row, its delete and its nested lines are all skipped.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_itemGroupLineRet.TotalAmount))
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",TotalAmount"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@TotalAmount"
                                End If
                                ' The fifteen custom fields on the group row are each optional, as
                                ' in the other passes.
                                If _itemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _itemGroupLineRet.CustomField1)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField1"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField1"
                                End If
                                If _itemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _itemGroupLineRet.CustomField2)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField2"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField2"
                                End If
                                If _itemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _itemGroupLineRet.CustomField3)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField3"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField3"
                                End If
                                If _itemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _itemGroupLineRet.CustomField4)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField4"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField4"
                                End If
                                If _itemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _itemGroupLineRet.CustomField5)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField5"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField5"
                                End If
                                If _itemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _itemGroupLineRet.CustomField6)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField6"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField6"
                                End If
                                If _itemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _itemGroupLineRet.CustomField7)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField7"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField7"
                                End If
                                If _itemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _itemGroupLineRet.CustomField8)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField8"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField8"
                                End If
                                If _itemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _itemGroupLineRet.CustomField9)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField9"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField9"
                                End If
                                If _itemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _itemGroupLineRet.CustomField10)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField10"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField10"
                                End If
                                If _itemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _itemGroupLineRet.CustomField11)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField11"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField11"
                                End If
                                If _itemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _itemGroupLineRet.CustomField12)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField12"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField12"
                                End If
                                If _itemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _itemGroupLineRet.CustomField13)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField13"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField13"
                                End If
                                If _itemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _itemGroupLineRet.CustomField14)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField14"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField14"
                                End If
                                If _itemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _itemGroupLineRet.CustomField15)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",CustomField15"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the group line itself and is written
                                ' only when set.
                                If _itemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _itemGroupLineRet.PARENT_IDKEY)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",PARENT_IDKEY"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@PARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out. Any other value is sent as its string
                                ' form.
                                If _itemGroupLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _itemGroupLineRet.SeqNum.ToString)
                                    mysqlcmd_part2 = mysqlcmd_part2 & _
                                        ",SeqNum"
                                    mysqlcmd_part3 = mysqlcmd_part3 & _
                                        ",@SeqNum"
                                End If
                                ' The group row's statement is joined here. The nested lines build
                                ' their own statements in the same three strings afterwards.
                                mysqlcmd_part1 = mysqlcmd_part1 & mysqlcmd_part2 & " ) VALUES ( " & mysqlcmd_part3 & " )"
                                ' The group row and its nested lines all use the same open
                                ' connection.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = mysqlcmd_part1
                            End With

                            ' The group row is inserted before its nested lines. If this throws,
                            ' the Catch is reached before the delete and before any nested insert
                            ' for this group.
                            commandMySQL.ExecuteNonQuery()

                            ' This delete is keyed on the group line's TxnLineID, not on the
                            ' bill's TxnID. It runs after the group row has been written and
                            ' before any of that group's nested item lines are inserted. If the
                            ' group insert above throws, neither this call nor the nested inserts
                            ' run.
                            DeleteChildRecordFromDB("itemlineret", _itemGroupLineRet.TxnLineID)
                            ' The nested item lines come from the group's own itemLineRetList, not
                            ' from the bill's list handled in the previous pass.
                            For Each _itemLineRet As ItemLineRet In _itemGroupLineRet.itemLineRetList
                                ' part2 and part3 are reset for each nested line, since they still
                                ' hold the group insert's lists or the previous nested line's
                                ' lists.
                                mysqlcmd_part2 = ""
                                ' part1 is overwritten as well, so the group's statement text is
                                ' gone once the first nested line starts building.
                                mysqlcmd_part3 = ""
                                mysqlcmd_part1 = "INSERT INTO itemlineret ( "
                                '
                                'Insert values into database
                                '
                                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                                ' A new command for each nested line keeps its parameters apart
                                ' from the group row's and from the other nested lines'.
                                With commandMySQL
                                    .Parameters.Clear()

                                    ' Same ordering rule as everywhere else: TxnLineID is the only
                                    ' entry without a leading comma and must stay first.
                                    If _itemLineRet.TxnLineID <> "" Then
                                        ' A failure on a nested line is logged under the group's
                                        ' TxnLineID, not this one, because the Catch belongs to
                                        ' the group.
                                        .Parameters.AddWithValue("@TxnLineID", _itemLineRet.TxnLineID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            "TxnLineID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            "@TxnLineID"
                                    End If
                                    ' The nested item line fields follow the same rules as in the
                                    ' direct item line pass: each is written only when non-empty.
                                    If _itemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", _itemLineRet.ItemRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",ItemRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@ItemRef_ListID"
                                    End If
                                    If _itemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", _itemLineRet.ItemRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",ItemRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@ItemRef_FullName"
                                    End If
                                    If _itemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", _itemLineRet.SalesRepRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",SalesRepRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@SalesRepRef_ListID"
                                    End If
                                    If _itemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", _itemLineRet.SalesRepRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",SalesRepRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@SalesRepRef_FullName"
                                    End If
                                    If _itemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", _itemLineRet.InvSiteRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",InvSiteRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@InvSiteRef_ListID"
                                    End If
                                    If _itemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", _itemLineRet.InvSiteRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",InvSiteRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@InvSiteRef_FullName"
                                    End If
                                    If _itemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _itemLineRet.InvSiteLocRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",InvSiteLocRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@InvSiteLocRef_ListID"
                                    End If
                                    If _itemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _itemLineRet.InvSiteLocRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",InvSiteLocRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@InvSiteLocRef_FullName"
                                    End If
                                    If _itemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", _itemLineRet.SerialNumber)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",SerialNumber"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@SerialNumber"
                                    End If
                                    If _itemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", _itemLineRet.LotNumber)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",LotNumber"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@LotNumber"
                                    End If
                                    If _itemLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", _itemLineRet.Desc)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",Description"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@Description"
                                    End If
                                    ' A nested quantity that cannot be parsed ends this group's
                                    ' loop. Earlier nested lines stay written.
                                    If _itemLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_itemLineRet.Quantity))
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",Quantity"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@Quantity"
                                    End If
                                    If _itemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", _itemLineRet.UnitOfMeasure)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",UnitOfMeasure"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@UnitOfMeasure"
                                    End If
                                    If _itemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _itemLineRet.OverrideUOMSetRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",OverrideUOMSetRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If _itemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _itemLineRet.OverrideUOMSetRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",OverrideUOMSetRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' Cost is parsed with the current culture, as in the direct
                                    ' item line pass.
                                    If _itemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_itemLineRet.Cost))
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",Cost"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@Cost"
                                    End If
                                    ' Amount is parsed with the current culture, as in the direct
                                    ' item line pass.
                                    If _itemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_itemLineRet.Amount))
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",Amount"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@Amount"
                                    End If
                                    If _itemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", _itemLineRet.CustomerRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomerRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomerRef_ListID"
                                    End If
                                    If _itemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", _itemLineRet.CustomerRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomerRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomerRef_FullName"
                                    End If
                                    If _itemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", _itemLineRet.ClassRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",ClassRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@ClassRef_ListID"
                                    End If
                                    If _itemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", _itemLineRet.ClassRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",ClassRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@ClassRef_FullName"
                                    End If
                                    If _itemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _itemLineRet.SalesTaxCodeRef_ListID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",SalesTaxCodeRef_ListID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If _itemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _itemLineRet.SalesTaxCodeRef_FullName)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",SalesTaxCodeRef_FullName"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If _itemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", _itemLineRet.BillableStatus)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",BillableStatus"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@BillableStatus"
                                    End If
                                    ' The linked transaction ID and line ID are each written only
                                    ' when present.
                                    If _itemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", _itemLineRet.LinkedTxnID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",LinkedTxnID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@LinkedTxnID"
                                    End If
                                    If _itemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", _itemLineRet.LinkedTxnLineID)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",LinkedTxnLineID"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@LinkedTxnLineID"
                                    End If
                                    ' The fifteen custom fields of a nested line are each
                                    ' optional.
                                    If _itemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", _itemLineRet.CustomField1)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField1"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField1"
                                    End If
                                    If _itemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", _itemLineRet.CustomField2)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField2"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField2"
                                    End If
                                    If _itemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", _itemLineRet.CustomField3)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField3"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField3"
                                    End If
                                    If _itemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", _itemLineRet.CustomField4)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField4"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField4"
                                    End If
                                    If _itemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", _itemLineRet.CustomField5)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField5"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField5"
                                    End If
                                    If _itemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", _itemLineRet.CustomField6)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField6"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField6"
                                    End If
                                    If _itemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", _itemLineRet.CustomField7)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField7"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField7"
                                    End If
                                    If _itemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", _itemLineRet.CustomField8)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField8"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField8"
                                    End If
                                    If _itemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", _itemLineRet.CustomField9)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField9"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField9"
                                    End If
                                    If _itemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", _itemLineRet.CustomField10)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField10"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField10"
                                    End If
                                    If _itemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", _itemLineRet.CustomField11)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField11"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField11"
                                    End If
                                    If _itemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", _itemLineRet.CustomField12)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField12"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField12"
                                    End If
                                    If _itemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", _itemLineRet.CustomField13)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField13"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField13"
                                    End If
                                    If _itemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", _itemLineRet.CustomField14)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField14"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField14"
                                    End If
                                    If _itemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", _itemLineRet.CustomField15)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",CustomField15"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY comes from the nested item line itself and is
                                    ' written only when set.
                                    If _itemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", _itemLineRet.PARENT_IDKEY)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",PARENT_IDKEY"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when the nested line
                                    ' carries one; a blank value leaves the column at its default.
                                    If _itemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _itemLineRet.GroupPARENT_IDKEY)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",GroupPARENT_IDKEY"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 leaves SeqNum out, as in the other passes.
                                    If _itemLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", _itemLineRet.SeqNum.ToString)
                                        mysqlcmd_part2 = mysqlcmd_part2 & _
                                            ",SeqNum"
                                        mysqlcmd_part3 = mysqlcmd_part3 & _
                                            ",@SeqNum"
                                    End If
                                    ' The nested line's statement is built in part1, which
                                    ' replaces the group's text. A later log entry therefore shows
                                    ' this statement if this line fails.
                                    mysqlcmd_part1 = mysqlcmd_part1 & mysqlcmd_part2 & " ) VALUES ( " & mysqlcmd_part3 & " )"
                                    ' Nested lines use the same open connection as the group row.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = mysqlcmd_part1
                                End With

                                ' A failure here ends the loop for this group. Nested lines after
                                ' it are not written, while the group row and the nested lines
                                ' before it stay.
                                commandMySQL.ExecuteNonQuery()
                            Next

                        Catch ex As Exception
                            ' mysqlcmd_part1 shows the statement being built when the failure
                            ' struck, which may be a nested item line's insert rather than the
                            ' group's own.
                            glog.LogEntry(gError, "Error Populating MySQL Server db. TxnLineID:" & _itemGroupLineRet.TxnLineID & ". " & mysqlcmd_part1 & " " & ex.Message, gMyName, False)
                            ' Filed under "ItemGroupLine" with the group's TxnLineID, even when
                            ' the failing statement was a nested item line.
                            NewError("ItemGroupLine", "Populating MySQL Server db", ex.Message, _itemGroupLineRet.TxnLineID)
                        End Try
                    Next

                    ' Closes the child progress for this bill once all its group lines have been
                    ' tried.
                    RaiseEvent ChildTableEvent("")
                Next
            End If
        Finally

        End Try

    End Sub

End Class
