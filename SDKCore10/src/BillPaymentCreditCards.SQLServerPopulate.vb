Imports System.Data.SqlClient

Partial Public Class BillPaymentCreditCards
#Region "Populate SQL Server database"
    ''' <summary>
    ''' Writes each payment as an update or insert keyed on TxnID, then replaces the applied-to rows
    ''' of each payment. Uses the shared connection oConnSQL and the command field commandSQL, and
    ''' adds to gRowsAdded and gRowsUpdated.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _billPaymentCreditCardList As List(Of BillPaymentCreditCard))
        ' commandSQLText is shared by every parent and child statement and is reset only when a
        ' new statement starts. The Catch blocks log whatever text it holds at the moment of
        ' failure, so a failure in the existence lookup logs the text left over from the previous
        ' record.
        Dim commandSQLText As String = ""
        Dim commandSubSQ As String = ""
        ' The two portions grow in step during an insert. The nth column name in FieldNamePortion
        ' must match the nth parameter name in FieldParamPortion, so any field added to one must
        ' be added to the other in the same place.
        Dim FieldNamePortion As String = ""
        Dim FieldParamPortion As String = ""
        ' ExecuteScalar returns a boxed value, so rowCount is an Object, and the comparison with 0
        ' further down is late-bound. The variable lives outside the loop. When the lookup does
        ' not run, rowCount keeps its earlier value, which is 0 for the first record, so with no
        ' lookups every record takes the INSERT branch.
        Dim rowCount As Object = 0
        ' childCount adds up the children of each parent that was written without error. It
        ' becomes the total reported through ChildRecordEvent in the second pass.
        Dim childCount As Long = 0

        ' Records are handled in list order. Each record has its own Try, so a bad record does not
        ' stop the records after it.
        For Each dr As BillPaymentCreditCard In _billPaymentCreditCardList
            Try
                ' The same status text is raised once per record, before the cancel check.
                RaiseEvent StatusEvent("Sending to database: BillPaymentCreditCard")
                'Check to see if user wants to cancel populate
                If gCancel = True Then
                    ' Leaving here also skips the whole child pass, so no child rows are written
                    ' in this call. Parent rows already written before the cancel stay in the
                    ' table.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                'Check to see if record already exists
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Any count above 0 takes the UPDATE branch. If several rows share the TxnID,
                    ' the UPDATE's WHERE clause changes all of them.
                    commandSubSQ = "SELECT COUNT(*) FROM billpaymentcreditcard WHERE TxnID = @TxnID"
                    ' commandSQL is a field that each statement replaces with a new SqlCommand, so
                    ' no parameters carry over from one statement to the next.
                    commandSQL = New SqlCommand(commandSubSQ, oConnSQL)
                    ' A Nothing TxnID is looked up as an empty string.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(dr.TxnID, ""))
                    ' COUNT(*) comes back as an Int32, so rowCount holds a boxed Integer from here
                    ' on.
                    rowCount = commandSQL.ExecuteScalar()
                End If
                'If record exists
                If rowCount > 0 Then

                    ' The trailing space in "Set " is what the Replace after the field list looks
                    ' for when it removes a leading comma.
                    commandSQLText = "UPDATE billpaymentcreditcard Set "

                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' Every later field is appended with a leading comma, so this assignment
                        ' has to remain first in the SET list.
                        If dr.TimeCreated <> "" Then
                            ' Convert.ToDateTime, Convert.ToDecimal and Integer.Parse throw on
                            ' text they cannot parse. The Catch below then logs this record and
                            ' the loop moves on to the next one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            ' TimeCreated is the only field here with no leading comma. When it is
                            ' empty, the next field starts with a comma, and the Replace below
                            ' removes it.
                            commandSQLText &= "TimeCreated=@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            commandSQLText &= ",TimeModified=@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            commandSQLText &= ",EditSequence=@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers, so text such as "12.0"
                            ' throws and the record goes to the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            commandSQLText &= ",TxnNumber=@TxnNumber"
                        End If
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which AddWithValue sends as SQL
                            ' NULL. The SET assignment after this block is always appended, so the
                            ' column is cleared when the source is empty.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        ' Reference, RefNumber and Memo columns are always in the SET list and
                        ' receive DBNull when the source is empty, so an update clears them. Date,
                        ' number, ExternalGUID and UserData columns are written only when present,
                        ' so an empty value leaves the stored one unchanged.
                        commandSQLText &= ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        commandSQLText &= ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        commandSQLText &= ",APAccountRef_ListID=@APAccountRef_ListID"
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        commandSQLText &= ",APAccountRef_FullName=@APAccountRef_FullName"
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            commandSQLText &= ",TxnDate=@TxnDate"
                        End If
                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", Convert.DBNull)
                        End If
                        commandSQLText &= ",CreditCardAccountRef_ListID=@CreditCardAccountRef_ListID"
                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", Convert.DBNull)
                        End If
                        commandSQLText &= ",CreditCardAccountRef_FullName=@CreditCardAccountRef_FullName"
                        If dr.Amount <> "" Then
                            ' Convert.ToDecimal and Convert.ToDateTime read text using the current
                            ' culture. Under a culture that uses "." as a group separator, "12.50"
                            ' is read as 1250, so the thread culture must match the source format.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            commandSQLText &= ",Amount=@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        commandSQLText &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        commandSQLText &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            commandSQLText &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            commandSQLText &= ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        commandSQLText &= ",RefNumber=@RefNumber"
                        If dr.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", dr.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        commandSQLText &= ",Memo=@Memo"
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            commandSQLText &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            commandSQLText &= ",UserData=@UserData"
                        End If
                        ' With an empty TimeCreated, the text starts "UPDATE billpaymentcreditcard
                        ' Set ,TimeModified=@TimeModified"; this Replace turns it into "Set
                        ' TimeModified=@TimeModified". PayeeEntityRef_ListID is always appended,
                        ' so the SET list is never empty.
                        commandSQLText = commandSQLText.Replace("Set ,", "Set ")
                        If dr.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            ' The WHERE clause is appended after the Replace, so the Replace works
                            ' only on the SET list.
                            commandSQLText &= " WHERE TxnID=@TxnID"
                        End If
                        ' oConnSQL must already be open. Executing on a closed connection throws
                        ' InvalidOperationException, and the Catch logs that error for each
                        ' record.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = commandSQLText
                    End With
                    ' Any parameter added without a matching placeholder in the text is still
                    ' sent, but no statement above relies on that.
                    commandSQL.ExecuteNonQuery()
                    ' Counted as updated whether or not the statement matched a row; the
                    ' affected-row count from ExecuteNonQuery is not checked.
                    gRowsUpdated += 1
                Else 'If Record doesn't exist
                    ' The portions are declared outside the loop. Without this reset, columns from
                    ' the previous insert would accumulate into this one.
                    FieldNamePortion = ""
                    FieldParamPortion = ""

                    ' The trailing space after "(" is part of the final text. The field lists add
                    ' no other separator before the first column.
                    commandSQLText = "INSERT INTO billpaymentcreditcard ( "

                    ' A fresh command again keeps the lookup's @TxnID parameter from being sent
                    ' twice.
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID is the only field added without a leading comma, so it must stay
                        ' the first column. Empty fields are left out entirely, so their columns
                        ' take the table default.
                        If dr.TxnID <> "" Then
                            ' On insert, TxnID is supplied from the record, not generated by this
                            ' code, so it must be present in the source for the row to be found by
                            ' later lookups.
                            .Parameters.AddWithValue("@TxnID", dr.TxnID)
                            FieldNamePortion &= "TxnID"
                            FieldParamPortion &= "@TxnID"
                        End If
                        If dr.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dr.TimeCreated))
                            FieldNamePortion &= ",TimeCreated"
                            FieldParamPortion &= ",@TimeCreated"
                        End If
                        If dr.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dr.TimeModified))
                            FieldNamePortion &= ",TimeModified"
                            FieldParamPortion &= ",@TimeModified"
                        End If
                        If dr.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dr.EditSequence)
                            FieldNamePortion &= ",EditSequence"
                            FieldParamPortion &= ",@EditSequence"
                        End If
                        If dr.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dr.TxnNumber))
                            FieldNamePortion &= ",TxnNumber"
                            FieldParamPortion &= ",@TxnNumber"
                        End If
                        If dr.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", dr.PayeeEntityRef_ListID)
                            FieldNamePortion &= ",PayeeEntityRef_ListID"
                            FieldParamPortion &= ",@PayeeEntityRef_ListID"
                        End If
                        If dr.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", dr.PayeeEntityRef_FullName)
                            FieldNamePortion &= ",PayeeEntityRef_FullName"
                            FieldParamPortion &= ",@PayeeEntityRef_FullName"
                        End If
                        If dr.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", dr.APAccountRef_ListID)
                            FieldNamePortion &= ",APAccountRef_ListID"
                            FieldParamPortion &= ",@APAccountRef_ListID"
                        End If
                        If dr.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", dr.APAccountRef_FullName)
                            FieldNamePortion &= ",APAccountRef_FullName"
                            FieldParamPortion &= ",@APAccountRef_FullName"
                        End If
                        If dr.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dr.TxnDate))
                            FieldNamePortion &= ",TxnDate"
                            FieldParamPortion &= ",@TxnDate"
                        End If
                        If dr.CreditCardAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_ListID", dr.CreditCardAccountRef_ListID)
                            FieldNamePortion &= ",CreditCardAccountRef_ListID"
                            FieldParamPortion &= ",@CreditCardAccountRef_ListID"
                        End If
                        If dr.CreditCardAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CreditCardAccountRef_FullName", dr.CreditCardAccountRef_FullName)
                            FieldNamePortion &= ",CreditCardAccountRef_FullName"
                            FieldParamPortion &= ",@CreditCardAccountRef_FullName"
                        End If
                        If dr.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dr.Amount))
                            FieldNamePortion &= ",Amount"
                            FieldParamPortion &= ",@Amount"
                        End If
                        If dr.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dr.CurrencyRef_ListID)
                            FieldNamePortion &= ",CurrencyRef_ListID"
                            FieldParamPortion &= ",@CurrencyRef_ListID"
                        End If
                        If dr.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dr.CurrencyRef_FullName)
                            FieldNamePortion &= ",CurrencyRef_FullName"
                            FieldParamPortion &= ",@CurrencyRef_FullName"
                        End If
                        If dr.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dr.ExchangeRate))
                            FieldNamePortion &= ",ExchangeRate"
                            FieldParamPortion &= ",@ExchangeRate"
                        End If
                        If dr.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(dr.AmountInHomeCurrency))
                            FieldNamePortion &= ",AmountInHomeCurrency"
                            FieldParamPortion &= ",@AmountInHomeCurrency"
                        End If
                        If dr.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dr.RefNumber)
                            FieldNamePortion &= ",RefNumber"
                            FieldParamPortion &= ",@RefNumber"
                        End If
                        If dr.Memo <> "" Then
                            ' The column name is bracket-quoted in the field list. The parameter
                            ' name only has to match the one in FieldParamPortion, not the column.
                            .Parameters.AddWithValue("@FooMemo", dr.Memo)
                            FieldNamePortion &= ",[Memo]"
                            FieldParamPortion &= ",@FooMemo"
                        End If
                        If dr.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dr.ExternalGUID)
                            FieldNamePortion &= ",ExternalGUID"
                            FieldParamPortion &= ",@ExternalGUID"
                        End If
                        If dr.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dr.UserData)
                            FieldNamePortion &= ",UserData"
                            FieldParamPortion &= ",@UserData"
                        End If
                        ' With only TxnID and Amount present this gives "INSERT INTO
                        ' billpaymentcreditcard ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        commandSQLText = commandSQLText & FieldNamePortion & " ) VALUES ( " & FieldParamPortion & " )"
                        ' Connection, type and text are set only after both portions are complete,
                        ' because the text depends on which fields were present.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = commandSQLText
                    End With
                    commandSQL.ExecuteNonQuery()
                    ' gRowsAdded is shared state that is never reset here, so callers see totals
                    ' added across calls unless they reset it themselves.
                    gRowsAdded += 1
                End If

                ' Progress counts only records written without error, so after failures the
                ' reported count stays below gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' This line runs only after a successful write. A parent that failed adds nothing
                ' to childCount, but its children are still inserted in the second pass.
                childCount += dr.appliedToTxnRetList.Count


            Catch ex As Exception
                ' A failure affects only this record. It is logged with the partly built SQL text
                ' and recorded through NewError under TableNameQB, and neither row counter is
                ' incremented.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & dr.TxnID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                ' The error is recorded against TableNameQB with the parent's TxnID, separately
                ' from the log entry above.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, dr.TxnID)
            End Try
        Next
        ' numChildRows is a Long but is passed to ChildRecordEvent through CInt, which throws
        ' OverflowException above Int32.MaxValue.
        Dim numChildRows As Long
        ' Child rows are written in a second pass, only after every parent has been inserted or
        ' updated, including parents whose own write failed.
        For Each dr As BillPaymentCreditCard In _billPaymentCreditCardList
            'Loop through each sub record and populate to database
            If gSupportSubTablesPopulate = True Then
                'AppliedToTxnRet
                'We are going to pass the child records one at a time as we are getting an exceeded stack space exception if we try to batch update. We will delete the associated child records at the start of this
                If dr.appliedToTxnRetList.Count > 0 Then
                    'Check to see if user wants to cancel populate
                    If gCancel = True Then
                        ' Cancel is checked only for parents that have children. Parents already
                        ' processed keep their new child rows, and later parents keep their old
                        ' ones.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Existing child rows for this TxnID are removed before any insert, so
                    ' afterwards the child table holds only what this pass inserts. A child insert
                    ' that fails below leaves that row missing; the old row is not put back.
                    DeleteChildRecordFromDB("appliedtotxnret", dr.TxnID)
                    ' ChildTableEvent names the child table before its rows start, and it is
                    ' cleared with an empty string once they finish.
                    RaiseEvent ChildTableEvent("AppliedToTxnRet")
                    RaiseEvent StatusEvent("Sending to database: AppliedToTxnRet")

                    numChildRows = 0
                    For Each sdr As AppliedToTxnRet In dr.appliedToTxnRetList
                        Try
                            ' numChildRows restarts at 1 for each parent, so progress is reported
                            ' per parent.
                            numChildRows += 1
                            ' For two parents with 3 and 2 children, childCount is 5, and the
                            ' events report 1/5, 2/5, 3/5 and then 1/5, 2/5.
                            RaiseEvent ChildRecordEvent(CInt(numChildRows), CInt(childCount))

                            FieldNamePortion = ""
                            FieldParamPortion = ""
                            commandSQLText = "INSERT INTO appliedtotxnret ( "
                            ' Each child gets its own command and parameter set, so a failed child
                            ' leaves nothing behind for the next one.
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' The child's TxnID goes in as its own column. The parent's TxnID
                                ' is used only for the delete above.
                                If sdr.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", sdr.TxnID)
                                    FieldNamePortion &= "TxnID"
                                    FieldParamPortion &= "@TxnID"
                                End If
                                If sdr.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", sdr.TxnType)
                                    FieldNamePortion &= ",TxnType"
                                    FieldParamPortion &= ",@TxnType"
                                End If
                                If sdr.TxnDate <> "" Then
                                    ' Child dates and amounts go through the same
                                    ' culture-dependent conversions as the parent's, and a parse
                                    ' failure skips only this child.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(sdr.TxnDate))
                                    FieldNamePortion &= ",TxnDate"
                                    FieldParamPortion &= ",@TxnDate"
                                End If
                                If sdr.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", sdr.RefNumber)
                                    FieldNamePortion &= ",RefNumber"
                                    FieldParamPortion &= ",@RefNumber"
                                End If
                                If sdr.BalanceRemaining <> "" Then
                                    .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(sdr.BalanceRemaining))
                                    FieldNamePortion &= ",BalanceRemaining"
                                    FieldParamPortion &= ",@BalanceRemaining"
                                End If
                                If sdr.CreditRemaining <> "" Then
                                    .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(sdr.CreditRemaining))
                                    FieldNamePortion &= ",CreditRemaining"
                                    FieldParamPortion &= ",@CreditRemaining"
                                End If
                                If sdr.CreditRemainingInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(sdr.CreditRemainingInHomeCurrency))
                                    FieldNamePortion &= ",CreditRemainingInHomeCurrency"
                                    FieldParamPortion &= ",@CreditRemainingInHomeCurrency"
                                End If
                                If sdr.RefundAmountInHomeCurrency <> "" Then
                                    .Parameters.AddWithValue("@RefundAmountInHomeCurrency", Convert.ToDecimal(sdr.RefundAmountInHomeCurrency))
                                    FieldNamePortion &= ",RefundAmountInHomeCurrency"
                                    FieldParamPortion &= ",@RefundAmountInHomeCurrency"
                                End If
                                If sdr.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(sdr.Amount))
                                    FieldNamePortion &= ",Amount"
                                    FieldParamPortion &= ",@Amount"
                                End If
                                If sdr.DiscountAmount <> "" Then
                                    .Parameters.AddWithValue("@DiscountAmount", Convert.ToDecimal(sdr.DiscountAmount))
                                    FieldNamePortion &= ",DiscountAmount"
                                    FieldParamPortion &= ",@DiscountAmount"
                                End If
                                If sdr.DiscountAccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_ListID", sdr.DiscountAccountRef_ListID)
                                    FieldNamePortion &= ",DiscountAccountRef_ListID"
                                    FieldParamPortion &= ",@DiscountAccountRef_ListID"
                                End If
                                If sdr.DiscountAccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountAccountRef_FullName", sdr.DiscountAccountRef_FullName)
                                    FieldNamePortion &= ",DiscountAccountRef_FullName"
                                    FieldParamPortion &= ",@DiscountAccountRef_FullName"
                                End If
                                If sdr.DiscountClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_ListID", sdr.DiscountClassRef_ListID)
                                    FieldNamePortion &= ",DiscountClassRef_ListID"
                                    FieldParamPortion &= ",@DiscountClassRef_ListID"
                                End If
                                If sdr.DiscountClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@DiscountClassRef_FullName", sdr.DiscountClassRef_FullName)
                                    FieldNamePortion &= ",DiscountClassRef_FullName"
                                    FieldParamPortion &= ",@DiscountClassRef_FullName"
                                End If
                                ' PARENT_IDKEY is written only when the child already carries it.
                                ' This method does not copy the parent's TxnID into it.
                                If sdr.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", sdr.PARENT_IDKEY)
                                    FieldNamePortion &= ",PARENT_IDKEY"
                                    FieldParamPortion &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number; any other value is sent as
                                ' text.
                                If sdr.SeqNum <> -1 Then
                                    ' The value is sent as text, and the server converts it to the
                                    ' column's type. A value the column cannot hold fails the
                                    ' insert for this child only.
                                    .Parameters.AddWithValue("@SeqNum", sdr.SeqNum.ToString)
                                    FieldNamePortion &= ",SeqNum"
                                    FieldParamPortion &= ",@SeqNum"
                                End If

                                ' With TxnID, Amount and SeqNum 2 present, this gives "INSERT INTO
                                ' appliedtotxnret ( TxnID,Amount,SeqNum ) VALUES (
                                ' @TxnID,@Amount,@SeqNum )", with @SeqNum sent as "2".
                                commandSQLText = commandSQLText & FieldNamePortion & " ) VALUES ( " & FieldParamPortion & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = commandSQLText

                            End With
                            ' Each child insert runs as its own statement, so children inserted
                            ' before a failure stay in the table.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Child failures are logged with the child's own TxnID, not the
                            ' parent's, and the remaining children are still inserted.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & sdr.TxnID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                            ' NewError records the child failure under the literal table name
                            ' "AppliedToTxnRet", not under TableNameQB.
                            NewError("AppliedToTxnRet", "Populating Sql server db", ex.Message, sdr.TxnID)
                        End Try
                    Next
                    ' Clears the current child-table name once this parent's rows are done.
                    RaiseEvent ChildTableEvent("")
                End If

            End If
        Next
    End Sub
#End Region
End Class
