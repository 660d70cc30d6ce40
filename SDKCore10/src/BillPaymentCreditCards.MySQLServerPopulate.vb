Imports MySql.Data.MySqlClient

Partial Public Class BillPaymentCreditCards

    'MySQL database
    Private Sub MySQLServerPopulate(ByVal _billPaymentCreditCardList As List(Of BillPaymentCreditCard))

        ' Holds only the existence-lookup SQL. The UPDATE and INSERT statements are built in sSql,
        ' so the lookup text never ends up in them.
        Dim sSqlInsert As String = ""
        ' Shared by the parent UPDATE, the parent INSERT and the child INSERT. Each path reassigns
        ' it before appending, and the Catch blocks log whatever it holds when a statement fails.
        Dim sSql As String = ""
        ' Column list of an INSERT. It is emptied before every parent and every child INSERT,
        ' together with sSqlInsert2, because both strings live across all iterations and both
        ' passes.
        Dim sSqlInsert1 As String = ""
        ' Placeholder list that matches sSqlInsert1 position for position. For example,
        ' "@TxnID,@Amount" goes with the column list "TxnID,Amount".
        Dim sSqlInsert2 As String = ""
        ' Declared as Object because it holds the raw ExecuteScalar result, so the "count > 0"
        ' test below is late-bound.
        Dim count As Object = 0
        ' Declared once per call, so it sums children over the whole list, not per payment.
        ' Example: payments with 2 and 3 applied transactions give 5. The second pass then reports
        ' (1,5),(2,5) and then (1,5),(2,5),(3,5), because the numerator restarts for each payment
        ' while this total does not.
        Dim childRecordTotal As Long = 0

        ' The first pass writes only the parent rows. Each payment has its own Try, so a failure
        ' on one payment is logged and the loop moves on to the next.
        For Each dr As BillPaymentCreditCard In _billPaymentCreditCardList
            Try
                ' Raised once per payment, before the cancel check.
                RaiseEvent StatusEvent("Sending to database: BillPaymentCreditCard")
                ' Exit Sub leaves the whole method, so the second pass never runs. No child rows
                ' are then written for any payment, even for payments whose parent row was already
                ' saved in this pass.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The existence lookup runs only when user data fields are supported, when
                ' gAppendData is empty, or when the table already held rows.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords Then
                    ' The TxnID goes in as a parameter, so the lookup text is the same for every
                    ' payment.
                    sSqlInsert = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = @TxnID"
                    ' The command uses oConnMySQL as it is. Nothing in this method opens it, so
                    ' the connection must already be open when the method is called.
                    commandMySQL = New MySqlCommand(sSqlInsert, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@TxnID", dr.TxnID)
                    ' ExecuteScalar returns the COUNT(*) value boxed in an Object. Zero means the
                    ' payment is not yet in the table, and the INSERT branch below runs.
                    count = commandMySQL.ExecuteScalar()
                End If

                ' TxnID is the key for both the lookup and the UPDATE, so a payment already in the
                ' table is updated rather than inserted again.
                If count > 0 Then 'UPDATE
                    ' "Set " keeps a trailing space. Every field after TimeCreated appends itself
                    ' with a leading comma, which is why the cleanup before the WHERE clause is
                    ' needed.
                    sSql = "UPDATE billpaymentcreditcard Set "
                    ' A new command per record keeps parameters from the previous payment out of
                    ' this statement.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET field added without a leading comma. When it
                        ' is empty, the next field starts with a comma, and the text reads "Set
                        ' ,TimeModified=..." until the Replace below.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime, Convert.ToDecimal and Int32.Parse throw on text
                            ' they cannot parse. The exception lands in the Catch below before any
                            ' SQL runs, so nothing is written for that payment.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sSql += "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSql += ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSql += ",EditSequence=@EditSequence"
                        End If
                        ' Int32.Parse also throws OverflowException for numbers outside the Int32
                        ' range. The outcome is the same as for a parse failure: this payment is
                        ' not written and the error is recorded.
                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sSql += ",TxnNumber=@TxnNumber"
                        End If
                        ' Text and reference fields are always written on UPDATE, with DBNull when
                        ' empty, so a value cleared at the source also clears the column. Dates,
                        ' numbers, EditSequence, ExternalGUID and UserData are written only when
                        ' non-empty, so an empty value leaves the stored column as it was.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        ' The assignment is appended in both branches, so this column is always in
                        ' the SET clause. Because it always follows, the SET clause is never empty
                        ' even when every optional field is blank.
                        sSql += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sSql += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        sSql += ",APAccountRef_ListID=@APAccountRef_ListID"
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        sSql += ",APAccountRef_FullName=@APAccountRef_FullName"
                        ' TxnDate follows the date rule: a blank value keeps the stored date
                        ' instead of clearing it.
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSql += ",TxnDate=@TxnDate"
                        End If
                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", Convert.DBNull)
                        End If
                        sSql += ",CreditCardAccountRef_ListID=@CreditCardAccountRef_ListID"
                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", Convert.DBNull)
                        End If
                        sSql += ",CreditCardAccountRef_FullName=@CreditCardAccountRef_FullName"
                        ' Convert.ToDecimal(String) parses with the current thread culture, so the
                        ' decimal separator expected in Amount depends on the machine's regional
                        ' settings. The same holds for ExchangeRate and AmountInHomeCurrency
                        ' below, and for the dates parsed with Convert.ToDateTime.
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sSql += ",Amount=@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sSql += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSql += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSql += ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            sSql += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sSql += ",RefNumber=@RefNumber"
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sSql += ",Memo=@Memo"
                        ' ExternalGUID is written only when present, unlike RefNumber and Memo
                        ' just above, so a blank value never clears a stored GUID.
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSql += ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSql += ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated blank and TimeModified set, the text is
                        ' "UPDATE billpaymentcreditcard Set ,TimeModified=@TimeModified,...". The
                        ' Replace turns it into "Set TimeModified=@TimeModified,...". When
                        ' TimeCreated is present, there is no "Set ," and nothing changes.
                        sSql = sSql.Replace("Set ,", "Set ")
                        ' The WHERE clause uses the same TxnID value that the COUNT lookup
                        ' matched, so the UPDATE targets the row the lookup found.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSql += " WHERE TxnID=@TxnID"
                        End If
                        ' Connection, type and text are assigned only after all parameters are
                        ' added, because the SQL text is not known until every optional field has
                        ' been checked.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With
                    ' If this statement throws, the counter below is not incremented, and control
                    ' goes to this payment's Catch.
                    commandMySQL.ExecuteNonQuery()
                    ' Counts executed UPDATE statements, one per payment. It does not count the
                    ' rows MySQL reports as affected.
                    GlobalVariable.gRowsUpdated += 1
                Else 'INSERT
                    ' Both lists are cleared here because an earlier payment's INSERT may have
                    ' left text in them.
                    sSqlInsert1 = ""
                    sSqlInsert2 = ""
                    ' The opening parenthesis is written before any column is known. The closing
                    ' one and the VALUES part are added once both lists are complete.
                    sSql = "INSERT INTO billpaymentcreditcard ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is first and has no leading comma. Every later column adds its own
                        ' comma to both lists, so the column list and the value list stay the same
                        ' length and order.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            sSqlInsert1 += "TxnID"
                            sSqlInsert2 += "@TxnID"
                        End If
                        ' Unlike the UPDATE, an INSERT leaves blank fields out of the statement
                        ' entirely instead of sending DBNull.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            sSqlInsert1 += ",TimeCreated"
                            sSqlInsert2 += ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            sSqlInsert1 += ",TimeModified"
                            sSqlInsert2 += ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            sSqlInsert1 += ",EditSequence"
                            sSqlInsert2 += ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            sSqlInsert1 += ",TxnNumber"
                            sSqlInsert2 += ",@TxnNumber"
                        End If
                        ' Blank reference and text fields are also left out here, while the UPDATE
                        ' branch sends DBNull for the same fields.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            sSqlInsert1 += ",PayeeEntityRef_ListID"
                            sSqlInsert2 += ",@PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            sSqlInsert1 += ",PayeeEntityRef_FullName"
                            sSqlInsert2 += ",@PayeeEntityRef_FullName"
                        End If
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                            sSqlInsert1 += ",APAccountRef_ListID"
                            sSqlInsert2 += ",@APAccountRef_ListID"
                        End If
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                            sSqlInsert1 += ",APAccountRef_FullName"
                            sSqlInsert2 += ",@APAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            sSqlInsert1 += ",TxnDate"
                            sSqlInsert2 += ",@TxnDate"
                        End If
                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID)
                            sSqlInsert1 += ",CreditCardAccountRef_ListID"
                            sSqlInsert2 += ",@CreditCardAccountRef_ListID"
                        End If
                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName)
                            sSqlInsert1 += ",CreditCardAccountRef_FullName"
                            sSqlInsert2 += ",@CreditCardAccountRef_FullName"
                        End If
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            sSqlInsert1 += ",Amount"
                            sSqlInsert2 += ",@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            sSqlInsert1 += ",CurrencyRef_ListID"
                            sSqlInsert2 += ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            sSqlInsert1 += ",CurrencyRef_FullName"
                            sSqlInsert2 += ",@CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            sSqlInsert1 += ",ExchangeRate"
                            sSqlInsert2 += ",@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            sSqlInsert1 += ",AmountInHomeCurrency"
                            sSqlInsert2 += ",@AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            sSqlInsert1 += ",RefNumber"
                            sSqlInsert2 += ",@RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                            sSqlInsert1 += ",Memo"
                            sSqlInsert2 += ",@Memo"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            sSqlInsert1 += ",ExternalGUID"
                            sSqlInsert2 += ",@ExternalGUID"
                        End If
                        ' On the AddRecords path, the first response record gets gUserData before
                        ' this method runs, so this column carries that value whenever it is
                        ' non-empty.
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            sSqlInsert1 += ",UserData"
                            sSqlInsert2 += ",@UserData"
                        End If

                        ' Example: with only TxnID and Amount set, this gives "INSERT INTO
                        ' billpaymentcreditcard ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        sSql += sSqlInsert1 & " ) VALUES ( " & sSqlInsert2 & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With
                    ' If this statement throws, the Catch below handles it. The row counter, the
                    ' progress event and the child total are then left unchanged for this payment.
                    commandMySQL.ExecuteNonQuery()
                    ' Counts executed INSERT statements for parent rows only. Child INSERTs in the
                    ' second pass never change it.
                    GlobalVariable.gRowsAdded += 1
                End If
                ' Progress is the combined count of added and updated rows against gtotalRecord.
                ' Both counters are global, so they keep counting across calls.
                RaiseEvent RecordEvent((GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated), gtotalRecord)
                ' Reached only after the payment row was written without an exception. Child rows
                ' of a failed payment are therefore not added to this total, which is the
                ' denominator of ChildRecordEvent.
                childRecordTotal += dr.appliedToTxnRetList.Count

            Catch ex As Exception
                ' The log holds the SQL text built so far, with parameter names and not their
                ' values, plus the payment's TxnID.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dr.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                ' The error is recorded under the payment's TxnID, and the loop continues with the
                ' next payment.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, dr.TxnID)
            End Try
        Next dr

        ' The second pass walks every payment in the list, including those whose row failed in the
        ' first pass.
        For Each dr As BillPaymentCreditCard In _billPaymentCreditCardList
            ' With gSupportSubTablesPopulate off, no child rows are deleted or written. The parent
            ' rows from the first pass remain as written.
            If gSupportSubTablesPopulate Then
                ' Existing child rows are deleted only when the payment brings at least one child.
                ' A payment with an empty list keeps whatever child rows are already stored.
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' Cancel is checked before the delete, so a cancel never leaves a payment's
                    ' child rows deleted without their replacements.
                    If gCancel Then
                        ' This check comes before ChildTableEvent is raised, so a cancel never
                        ' leaves a child table announced without its closing empty name.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Deleting before inserting makes a rerun replace the child rows instead of
                    ' adding duplicates.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' The table name is announced before its rows, and the empty name after the
                    ' loop closes it. Listeners therefore see one open and close pair for each
                    ' payment that has children.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")
                    ' Restarts at 1 for each payment's child list.
                    Dim childRecordNumber As Long = 0

                    ' Each applied transaction becomes one appliedtotxnret row.
                    For Each drSub As AppliedToTxnRet In dr.appliedToTxnRetList

                        ' Each child has its own Try, so one bad child row is logged and skipped
                        ' while the remaining children of the same payment are still inserted.
                        Try
                            ' Incremented before the event, so the first child reports 1, not 0.
                            childRecordNumber += 1
                            ' CInt throws OverflowException for values above Int32.MaxValue. That
                            ' is caught below, and the child row is then skipped.
                            RaiseEvent ChildRecordEvent(CInt(childRecordNumber), CInt(childRecordTotal))

                            ' Cleared for each child because the lists would otherwise keep the
                            ' previous child's columns.
                            sSqlInsert1 = ""
                            sSqlInsert2 = ""

                            ' Child rows are always inserted, never updated, because the delete
                            ' above removed the old ones.
                            sSql = "INSERT INTO appliedtotxnret ( "
                            ' A new command for each child drops the previous child's parameters.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' Same building rule as the parent INSERT: TxnID first with no
                                ' comma, and only non-empty fields are written.
                                If drSub.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", drSub.TxnID)
                                    sSqlInsert1 += "TxnID"
                                    sSqlInsert2 += "@TxnID"
                                End If
                                If drSub.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", drSub.TxnType)
                                    sSqlInsert1 += ",TxnType"
                                    sSqlInsert2 += ",@TxnType"
                                End If
                                ' Child dates and amounts go through the same Convert calls as the
                                ' parent's. Text that cannot be parsed throws and skips only this
                                ' child.
                                If drSub.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(drSub.TxnDate))
                                    sSqlInsert1 += ",TxnDate"
                                    sSqlInsert2 += ",@TxnDate"
                                End If
                                If drSub.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", drSub.RefNumber)
                                    sSqlInsert1 += ",RefNumber"
                                    sSqlInsert2 += ",@RefNumber"
                                End If
                                If drSub.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(drSub.BalanceRemaining))
                                    sSqlInsert1 += ",BalanceRemaining"
                                    sSqlInsert2 += ",@BalanceRemaining"
                                End If
                                If drSub.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(drSub.CreditRemaining))
                                    sSqlInsert1 += ",CreditRemaining"
                                    sSqlInsert2 += ",@CreditRemaining"
                                End If
                                If drSub.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(drSub.CreditRemainingInHomeCurrency))
                                    sSqlInsert1 += ",CreditRemainingInHomeCurrency"
                                    sSqlInsert2 += ",@CreditRemainingInHomeCurrency"
                                End If
                                If drSub.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(drSub.RefundAmountInHomeCurrency))
                                    sSqlInsert1 += ",RefundAmountInHomeCurrency"
                                    sSqlInsert2 += ",@RefundAmountInHomeCurrency"
                                End If
                                If drSub.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(drSub.Amount))
                                    sSqlInsert1 += ",Amount"
                                    sSqlInsert2 += ",@Amount"
                                End If
                                If drSub.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(drSub.DiscountAmount))
                                    sSqlInsert1 += ",DiscountAmount"
                                    sSqlInsert2 += ",@DiscountAmount"
                                End If
                                If drSub.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", drSub.DiscountAccountRef_ListID)
                                    sSqlInsert1 += ",DiscountAccountRef_ListID"
                                    sSqlInsert2 += ",@DiscountAccountRef_ListID"
                                End If
                                If drSub.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", drSub.DiscountAccountRef_FullName)
                                    sSqlInsert1 += ",DiscountAccountRef_FullName"
                                    sSqlInsert2 += ",@DiscountAccountRef_FullName"
                                End If
                                If drSub.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", drSub.DiscountClassRef_ListID)
                                    sSqlInsert1 += ",DiscountClassRef_ListID"
                                    sSqlInsert2 += ",@DiscountClassRef_ListID"
                                End If
                                If drSub.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", drSub.DiscountClassRef_FullName)
                                    sSqlInsert1 += ",DiscountClassRef_FullName"
                                    sSqlInsert2 += ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is copied from the child object as is. This method
                                ' does not fill it from the payment, so it holds whatever value
                                ' the list was built with.
                                If drSub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", drSub.PARENT_IDKEY)
                                    sSqlInsert1 += ",PARENT_IDKEY"
                                    sSqlInsert2 += ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an absent sequence number, and the column is then left
                                ' out. The value is sent as its string form.
                                If drSub.SeqNum <> -1 Then
                                    ' Example: a SeqNum of 3 is sent as the string "3".
                                    .Parameters.AddWithValue("@SeqNum", drSub.SeqNum.ToString)
                                    sSqlInsert1 += ",SeqNum"
                                    sSqlInsert2 += ",@SeqNum"
                                End If

                                ' Example: a child with only TxnID, TxnType and Amount set gives
                                ' "INSERT INTO appliedtotxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                sSql += sSqlInsert1 & " ) VALUES ( " & sSqlInsert2 & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With
                            ' No counter is incremented for child rows, so gRowsAdded and the
                            ' RecordEvent progress reflect parent rows only.
                            commandMySQL.ExecuteNonQuery()

                        Catch ex As Exception
                            ' This entry and the error below carry the applied transaction's
                            ' TxnID, not the payment's, so they name the child row that failed.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & drSub.TxnID & ". " & sSql & " " & ex.Message, gMyName, False)
                            ' The error is recorded under the child table name instead of
                            ' TableNameQB, which keeps child failures apart from payment failures.
                            NewError("AppliedToTxnRet", "Populating MySQL server db", ex.Message, drSub.TxnID)
                        End Try

                    Next drSub

                    ' An empty table name tells listeners that the child table for this payment is
                    ' finished.
                    RaiseEvent ChildTableEvent("")
                End If

            End If

        Next dr
    End Sub

End Class
