' Writes a list of credit-card bill payments into an Access database over OleDb, then writes each
' payment's applied-to-transaction rows into a child table. AccessPopulate makes two passes over
' the same list. The first pass checks, per payment, whether a row with the same TxnID exists, and
' then either updates that row or inserts a new one. The second pass runs only when sub-table
' population is enabled, and it inserts the child rows for each payment that has any. Both passes
' share the class-level commandAccess and oConnAccess, read global flags such as gCancel, and
' report progress through events, while a failure on one record is logged and the loop moves on.
Imports System.Data.OleDb

Partial Public Class BillPaymentCreditCards

#Region "Access"

    ''' <summary>
    ''' oConnAccess must already be open, because every command runs on it. OleDb binds parameters
    ''' by position, not by name, so each AddWithValue call must come in the same order as its
    ''' placeholder appears in the SQL text, and every branch below keeps that pairing. An empty
    ''' list runs neither loop body and raises no events.
    ''' </summary>
    Private Sub AccessPopulate(_billPaymentCreditCardList As List(Of BillPaymentCreditCard))

        Dim strSQLCount As String = ""
        ' Declared outside the loops so that the catch blocks can put the statement text that was
        ' being built into the log entry.
        Dim strSQL As String = ""
        ' strSQL1 collects the column list and strValues collects the matching placeholder list
        ' for the INSERT statements.
        Dim strSQL1 As String = ""
        Dim strValues As String = ""
        ' Holds the COUNT(*) result that chooses between update and insert. It starts at 0 and is
        ' reassigned only when the existence query runs, so on a record where the query is skipped
        ' it keeps whatever the previous record left in it.
        Dim value As Object = 0

        ' Running total of child rows across every payment that got through the first pass without
        ' an exception; the second pass reports it as the overall child total.
        Dim countAppliedToTxnRet As Long = 0
        For Each dr As BillPaymentCreditCard In _billPaymentCreditCardList

            ' Each payment has its own Try, so a bad value or a failed statement affects only that
            ' record and the loop goes on to the next one.
            Try


                RaiseEvent StatusEvent("Sending to database: BillPaymentCreditCard")

                ' Cancel is checked before each payment. Exiting here leaves the remaining
                ' payments unwritten and skips the child pass entirely.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'Modified records that already exist in DB
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The existence query runs only when at least one of the three global flags
                    ' holds; otherwise the code goes straight to the update-or-insert choice with
                    ' the current content of value.
                    strSQLCount = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = @TxnID"

                    commandAccess = New OleDbCommand(strSQLCount, oConnAccess)
                    ' If() turns a Nothing TxnID into an empty string, so the parameter is never
                    ' null and the query then matches only rows whose TxnID is empty.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    value = commandAccess.ExecuteScalar()
                End If

                ' Any positive count takes the update path: a count of 1 updates the existing row
                ' and a count of 0 inserts a new one.
                If value > 0 Then
                    strSQL = "UPDATE billpaymentcreditcard Set "

                    ' A fresh command per record ensures that parameters bound for the previous
                    ' payment cannot carry over into this one.
                    commandAccess = New OleDbCommand

                    With commandAccess
                        .Parameters.Clear()

                        ' TimeCreated is the only SET clause written without a leading comma. When
                        ' it is empty, the first clause appended starts with a comma, and that
                        ' comma is removed further down.
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If

                        ' Dates, numbers, EditSequence, ExternalGUID and UserData are set only
                        ' when non-empty, so an empty source value leaves the stored column
                        ' unchanged.
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-numeric text. The catch below then logs
                            ' the record and it is not written.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            strSQL = strSQL & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference fields are always written. An empty value is sent as DBNull,
                        ' so on update an empty source clears the stored column instead of keeping
                        ' it.
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"

                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"

                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",APAccountRef_ListID=@APAccountRef_ListID"

                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",APAccountRef_FullName=@APAccountRef_FullName"

                        If dr.TxnDate <> "" Then
                            ' Convert.ToDateTime parses with the current culture, and unparseable
                            ' text throws into the record's catch block.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            strSQL = strSQL & ",TxnDate=@TxnDate"
                        End If

                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CreditCardAccountRef_ListID=@CreditCardAccountRef_ListID"

                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CreditCardAccountRef_FullName=@CreditCardAccountRef_FullName"

                        ' Convert.ToDecimal throws a FormatException for non-numeric text, and
                        ' that skips the whole payment.
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            strSQL = strSQL & ",Amount=@Amount"
                        End If

                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            strSQL = strSQL & ",ExchangeRate=@ExchangeRate"
                        End If

                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            strSQL = strSQL & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' RefNumber follows the same always-written rule as the reference fields,
                        ' so an empty value nulls the column.
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        strSQL = strSQL & ",RefNumber=@RefNumber"

                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", System.Convert.DBNull)
                        End If
                        ' Memo is bracketed so that Access reads it as a column name rather than
                        ' as a keyword.
                        strSQL = strSQL & ",[Memo]=@FooMemo"

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            strSQL = strSQL & ",ExternalGUID=@ExternalGUID"

                        End If


                        ' UserData is only added when present, so an update never erases user data
                        ' that is already stored.
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If

                        ' Strips the stray comma left when TimeCreated was empty. For example,
                        ' "UPDATE billpaymentcreditcard Set ,TimeModified=@TimeModified" becomes
                        ' "UPDATE billpaymentcreditcard Set TimeModified=@TimeModified". The SET
                        ' list is never empty, because the reference fields are always appended.
                        strSQL = strSQL.Replace("Set ,", "Set ")
                        ' TxnID is bound last because its placeholder is the last one in the text,
                        ' in the WHERE clause, and positional binding requires that order.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            strSQL = strSQL & " WHERE TxnID=@TxnID"
                        End If

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    ' ExecuteNonQuery throws if the connection is closed or the SQL is rejected;
                    ' either case lands in the catch and the update counter is not incremented.
                    commandAccess.ExecuteNonQuery()

                    ' Counted only after the statement ran without throwing.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'insert new record
                    strSQL1 = ""
                    strValues = ""

                    ' Unlike the update, the insert leaves out every empty field entirely, so
                    ' those columns get whatever the table assigns when no value is given.
                    strSQL = "INSERT INTO billpaymentcreditcard ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only column written without a leading comma, so the column
                        ' list and the placeholder list both start cleanly when it is present.
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            strSQL1 = strSQL1 & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If

                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            strSQL1 = strSQL1 & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If

                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            strSQL1 = strSQL1 & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If

                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            strSQL1 = strSQL1 & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If

                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(dr.TxnNumber))
                            strSQL1 = strSQL1 & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If

                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            strSQL1 = strSQL1 & ",PayeeEntityRef_ListID"
                            strValues = strValues & ",@PayeeEntityRef_ListID"
                        End If

                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            strSQL1 = strSQL1 & ",PayeeEntityRef_FullName"
                            strValues = strValues & ",@PayeeEntityRef_FullName"
                        End If

                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                            strSQL1 = strSQL1 & ",APAccountRef_ListID"
                            strValues = strValues & ",@APAccountRef_ListID"
                        End If

                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                            strSQL1 = strSQL1 & ",APAccountRef_FullName"
                            strValues = strValues & ",@APAccountRef_FullName"
                        End If

                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            strSQL1 = strSQL1 & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If

                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID)
                            strSQL1 = strSQL1 & ",CreditCardAccountRef_ListID"
                            strValues = strValues & ",@CreditCardAccountRef_ListID"
                        End If

                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName)
                            strSQL1 = strSQL1 & ",CreditCardAccountRef_FullName"
                            strValues = strValues & ",@CreditCardAccountRef_FullName"
                        End If

                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            strSQL1 = strSQL1 & ",Amount"
                            strValues = strValues & ",@Amount"
                        End If

                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            strSQL1 = strSQL1 & ",CurrencyRef_ListID"
                            strValues = strValues & ",@CurrencyRef_ListID"
                        End If

                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            strSQL1 = strSQL1 & ",CurrencyRef_FullName"
                            strValues = strValues & ",@CurrencyRef_FullName"
                        End If

                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            strSQL1 = strSQL1 & ",ExchangeRate"
                            strValues = strValues & ",@ExchangeRate"
                        End If

                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            strSQL1 = strSQL1 & ",AmountInHomeCurrency"
                            strValues = strValues & ",@AmountInHomeCurrency"
                        End If

                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            strSQL1 = strSQL1 & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If

                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            strSQL1 = strSQL1 & ",[Memo]"
                            strValues = strValues & ",@FooMemo"
                        End If

                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            strSQL1 = strSQL1 & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If


                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            strSQL1 = strSQL1 & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' The two lists are built in step with the parameters. For a payment with
                        ' only TxnID and Amount, this gives "INSERT INTO billpaymentcreditcard (
                        ' TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        strSQL = strSQL & strSQL1 & " ) VALUES ( " & strValues & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    commandAccess.ExecuteNonQuery()

                    ' Counted only after the insert succeeds, mirroring the update counter.
                    GlobalVariable.gRowsAdded += 1
                End If

                ' Reports the combined added and updated count against gtotalRecord. Both counters
                ' live in GlobalVariable, so the figure includes whatever they already held when
                ' this method started.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
                ' Reached only when the write above succeeded, so a failed payment adds nothing to
                ' the child total even though the second pass still visits its children.
                countAppliedToTxnRet += dr.appliedToTxnRetList.Count

            Catch ex As Exception
                ' The log line carries the TxnID, the SQL built so far and the exception message;
                ' after logging, the loop continues with the next payment.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _
                              dr.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                ' Records the failure under the table name held in TableNameQB together with the
                ' payment's TxnID.
                NewError(TableNameQB, "Populating Access", ex.Message, dr.TxnID)
            End Try

        Next

        ' The second pass starts only after every payment has been processed. It visits all
        ' payments in the list, whether or not their own row was written in the first pass.
        For Each dr As BillPaymentCreditCard In _billPaymentCreditCardList
            ' The sub-table flag is read per payment, and payments without children are passed
            ' over without raising any events.
            If gSupportSubTablesPopulate = True Then
                If dr.appliedToTxnRetList.Count > 0 Then
                    ' Cancel is checked again before each payment's child batch, and exiting stops
                    ' all remaining child inserts.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If


                    ' Runs once per payment, keyed by the parent TxnID, before any child insert.
                    ' The inserts that follow are plain INSERTs with no existence check.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)

                    ' Announces the child table before its rows are sent; the matching empty-name
                    ' event after the batch closes it.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")

                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                    ' childCount restarts at 0 for each payment, while countAppliedToTxnRet is the
                    ' total for the whole list. With two payments holding 3 and 2 children, the
                    ' events report 1..3 of 5, then 1..2 of 5.
                    Dim childCount As Long = 0

                    For Each ChildRecord As AppliedToTxnRet In dr.appliedToTxnRetList
                        ' Each child row has its own Try, so one bad row does not stop the other
                        ' rows of the same payment.
                        Try

                            childCount += 1
                            RaiseEvent ChildRecordEvent(childCount, countAppliedToTxnRet)

                            strSQL1 = ""
                            strValues = ""
                            ' Built the same way as the parent insert: only non-empty fields
                            ' become columns, and parameters are added in column order.
                            strSQL = "INSERT INTO appliedtotxnret ( "

                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                If ChildRecord.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", ChildRecord.TxnID)
                                    strSQL1 = strSQL1 & "TxnID"
                                    strValues = strValues & "@TxnID"
                                End If

                                If ChildRecord.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", ChildRecord.TxnType)
                                    strSQL1 = strSQL1 & ",TxnType"
                                    strValues = strValues & ",@TxnType"
                                End If

                                If ChildRecord.TxnDate <> "" Then
                                    ' Date and decimal conversions throw on malformed text, and
                                    ' only this child row is then skipped.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ChildRecord.TxnDate))
                                    strSQL1 = strSQL1 & ",TxnDate"
                                    strValues = strValues & ",@TxnDate"
                                End If

                                If ChildRecord.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", ChildRecord.RefNumber)
                                    strSQL1 = strSQL1 & ",RefNumber"
                                    strValues = strValues & ",@RefNumber"
                                End If

                                If ChildRecord.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(ChildRecord.BalanceRemaining))
                                    strSQL1 = strSQL1 & ",BalanceRemaining"
                                    strValues = strValues & ",@BalanceRemaining"
                                End If

                                If ChildRecord.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(ChildRecord.CreditRemaining))
                                    strSQL1 = strSQL1 & ",CreditRemaining"
                                    strValues = strValues & ",@CreditRemaining"
                                End If

                                If ChildRecord.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(ChildRecord.CreditRemainingInHomeCurrency))
                                    strSQL1 = strSQL1 & ",CreditRemainingInHomeCurrency"
                                    strValues = strValues & ",@CreditRemainingInHomeCurrency"
                                End If

                                If ChildRecord.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(ChildRecord.RefundAmountInHomeCurrency))
                                    strSQL1 = strSQL1 & ",RefundAmountInHomeCurrency"
                                    strValues = strValues & ",@RefundAmountInHomeCurrency"
                                End If

                                If ChildRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ChildRecord.Amount))
                                    strSQL1 = strSQL1 & ",Amount"
                                    strValues = strValues & ",@Amount"
                                End If

                                If ChildRecord.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(ChildRecord.DiscountAmount))
                                    strSQL1 = strSQL1 & ",DiscountAmount"
                                    strValues = strValues & ",@DiscountAmount"
                                End If

                                If ChildRecord.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", ChildRecord.DiscountAccountRef_ListID)
                                    strSQL1 = strSQL1 & ",DiscountAccountRef_ListID"
                                    strValues = strValues & ",@DiscountAccountRef_ListID"
                                End If

                                If ChildRecord.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", ChildRecord.DiscountAccountRef_FullName)
                                    strSQL1 = strSQL1 & ",DiscountAccountRef_FullName"
                                    strValues = strValues & ",@DiscountAccountRef_FullName"
                                End If

                                If ChildRecord.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", ChildRecord.DiscountClassRef_ListID)
                                    strSQL1 = strSQL1 & ",DiscountClassRef_ListID"
                                    strValues = strValues & ",@DiscountClassRef_ListID"
                                End If

                                If ChildRecord.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", ChildRecord.DiscountClassRef_FullName)
                                    strSQL1 = strSQL1 & ",DiscountClassRef_FullName"
                                    strValues = strValues & ",@DiscountClassRef_FullName"
                                End If

                                ' Like the other text fields, PARENT_IDKEY is included only when
                                ' non-empty.
                                If ChildRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ChildRecord.PARENT_IDKEY)
                                    strSQL1 = strSQL1 & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an absent sequence number, and that column is left out.
                                ' Any other value is bound as its string form.
                                If ChildRecord.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", ChildRecord.SeqNum.ToString)
                                    strSQL1 = strSQL1 & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                ' Same assembly as the parent insert; for example, a child with
                                ' TxnID, Amount and SeqNum gives "( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )".
                                strSQL = strSQL & strSQL1 & " ) VALUES ( " & strValues & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            commandAccess.ExecuteNonQuery()


                        Catch ex As Exception
                            ' Child failures are logged with the child's own TxnID and recorded
                            ' under "AppliedToTxnRet", and then the next child is processed.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _
                                          ChildRecord.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                            NewError("AppliedToTxnRet", "Populating Access", ex.Message, ChildRecord.TxnID)
                        End Try
                    Next

                    ' An empty table name is raised after each payment's child batch to mark the
                    ' end of that batch.
                    RaiseEvent ChildTableEvent("")
                End If
            End If
        Next
    End Sub

#End Region

#Region "Events"

#End Region

End Class
