Imports System.Data.OleDb

Partial Public Class ItemReceipts

    ''' <summary>
    ''' Writes every receipt in the list to the local database in separate passes over the whole
    ''' list. The first pass writes the itemreceipt header rows. Then, only when
    ''' gSupportSubTablesPopulate is set, come linked transactions, expense lines, item lines, and
    ''' item-group lines with their nested item lines. The last pass registers each receipt in the
    ''' items table. All headers are written before any child row. A failure is logged and
    ''' processing moves on to the next receipt. gCancel is polled before each receipt in every
    ''' pass, and when it is set the whole method ends, so the later passes do not run.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _itemReceiptList As List(Of ItemReceipt))


        ' Holds only the text of the existence lookup. None of the write statements below read it,
        ' and every receipt that is checked gets the same SELECT.
        Dim strQuery As String = ""
        ' Despite its name, DoesExist carries the SQL text of whatever statement is being built in
        ' every pass, UPDATE or INSERT. Every catch block writes it to the log. So when a failure
        ' happens before a new statement is started, the logged text belongs to an earlier receipt
        ' or an earlier pass.
        Dim DoesExist As String = ""
        ' Column-name half of each INSERT. All five insert passes share this one variable, so each
        ' pass resets it before adding its first column.
        Dim strInsert1 As String = ""
        ' Placeholder half of each INSERT, kept in the same order as strInsert1 and as the
        ' command's parameter list.
        Dim strInsert2 As String = ""
        ' Holds the raw ExecuteScalar result, so the "> 0" test below is late-bound. It lives
        ' outside the loop and is only reassigned when the existence lookup runs.
        Dim nRecCount As Object = 0
        ' These four totals add up the child lines of every receipt whose header write succeeded
        ' in the first pass. The child passes use them as the denominator for ChildRecordEvent.
        Dim expenseLineCount As Int64 = 0
        ' Sum of linkedTxnList.Count over the receipts whose header write succeeded. For example,
        ' two such receipts with 3 and 2 linked entries give 5.
        Dim linkedTxnCount As Int64 = 0
        ' Counts only the item lines attached straight to a receipt. Item lines nested inside
        ' groups are never added to this total.
        Dim itemLineCount As Int64 = 0
        ' Counts group lines only. The item lines nested in each group are not part of this total.
        Dim itemGroupLineCount As Int64 = 0


        ' First pass: one header row per receipt. A receipt that throws is logged and skipped, and
        ' the loop carries on with the next one.
        For Each receipt In _itemReceiptList
            ' One Try per receipt wraps the cancel check, the lookup, the statement build and the
            ' write, so an exception from any of them ends the work on this receipt only.
            Try

                ' Cancellation is checked before each receipt, never in the middle of building or
                ' running a statement.
                If gCancel = True Then
                    ' Raised just before leaving, so listeners learn of the cancel. Rows written
                    ' for earlier receipts stay, because nothing in this method wraps the writes
                    ' in a transaction.
                    RaiseEvent CancelEvent()
                    ' Leaves the whole method from inside the Try. There is no Finally block, so
                    ' nothing else runs, and the items-table pass is skipped as well.
                    Exit Sub
                End If

                ' Cleared per receipt so that if the lookup throws, the catch logs an empty
                ' statement instead of the previous receipt's SQL.
                DoesExist = ""
                ' Raised once per receipt with identical text, ahead of the existence lookup.
                RaiseEvent StatusEvent("Sending to database: ItemReceipt")

                ' The existence lookup runs when any of the three flags holds. Or does not
                ' short-circuit, so all three are evaluated. When the lookup is skipped, nRecCount
                ' is not reassigned. From its initial 0 that routes the receipt to the INSERT
                ' branch.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The TxnID reaches the database as a parameter value rather than being
                    ' spliced into the text, so quotes or other characters inside it need no
                    ' escaping.
                    strQuery = "SELECT COUNT(*) FROM itemreceipt WHERE TxnID = @TxnID"
                    ' oConnAccess must already be open. OleDbCommand throws on a closed
                    ' connection, and nothing in this method opens or closes it.
                    commandAccess = New OleDbCommand(strQuery, oConnAccess)
                    ' If() swaps a Nothing TxnID for an empty string, so the count still runs and
                    ' matches rows whose TxnID is "".
                    commandAccess.Parameters.AddWithValue("@TxnID", If(receipt.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, here the count,
                    ' boxed as an Object. If the call throws, nRecCount keeps its earlier value,
                    ' but the catch skips the receipt, so that stale value is never used for it.
                    nRecCount = commandAccess.ExecuteScalar()
                    ' Disposed before the write command is created, because the same commandAccess
                    ' member is reassigned just below.
                    commandAccess.Dispose()
                End If


                ' COUNT(*) always returns a number, so a row count of 1 or more means the receipt
                ' is already stored and gets an UPDATE.
                If (nRecCount > 0) Then

                    ' The OleDb provider binds parameters by position, not by name. Each parameter
                    ' must therefore be added in exactly the order its placeholder appears in the
                    ' SET list, and TxnID comes last because the WHERE clause is last.
                    DoesExist = "UPDATE itemreceipt Set "
                    'UPDATE
                    commandAccess = New OleDbCommand()
                    ' commandAccess is a member declared outside this method. From here on it
                    ' holds the UPDATE command for this receipt.
                    With commandAccess
                        ' The list has to start empty, because the first parameter added must
                        ' belong to the first placeholder that appears in the text.
                        .Parameters.Clear()

                        ' TimeCreated is appended with no leading comma, and every later
                        ' assignment brings its own comma. In VB, comparing Nothing with "" is
                        ' True, so a Nothing field is treated the same as an empty one.
                        ' Convert.ToDateTime parses with the current culture, and text it cannot
                        ' read throws. The receipt is then logged and skipped, and gRowsUpdated is
                        ' not incremented.
                        If receipt.TimeCreated <> "" Then
                            ' The parameter receives a DateTime value rather than the original
                            ' text, so the database gets a typed date.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(receipt.TimeCreated))
                            ' This assignment has no leading comma. If TimeCreated is empty, the
                            ' first assignment added is a later one that carries its comma, and
                            ' the Replace near the end of this block strips it.
                            DoesExist += "TimeCreated=@TimeCreated"
                        End If

                        ' Fields guarded like this are left out of the SET list when empty, so the
                        ' value already stored in that column stays untouched.
                        If receipt.TimeModified <> "" Then
                            ' Example: an empty TimeCreated with a present TimeModified gives
                            ' "UPDATE itemreceipt Set ,TimeModified=@TimeModified" at this point.
                            ' The later Replace turns that into "UPDATE itemreceipt Set
                            ' TimeModified=@TimeModified".
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(receipt.TimeModified))
                            ' With TimeCreated present, this is the second parameter and the
                            ' second assignment, matching the order in which both were added.
                            DoesExist += ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is bound as the text it holds, with no conversion, so this
                        ' field cannot cause a parse failure.
                        If receipt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", receipt.EditSequence)
                            ' An empty EditSequence leaves the stored value in place, like the
                            ' timestamps above it.
                            DoesExist += ",EditSequence=@EditSequence"
                        End If

                        ' The parse runs only for non-empty text, so an empty TxnNumber never
                        ' reaches Int32.Parse.
                        If receipt.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-integer text and on values above
                            ' 2147483647. In either case the whole receipt is logged and skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(receipt.TxnNumber))
                            ' Example: the text "42" is sent as the Int32 value 42, while "4.5"
                            ' would already have thrown on the line above.
                            DoesExist += ",TxnNumber=@TxnNumber"
                        End If

                        'VendorRef
                        If receipt.VendorRef_ListID <> "" Then
                            ' Reference fields are always part of the SET list. An empty value is
                            ' written as NULL, so a reference cleared at the source is also
                            ' cleared here. This differs from the conditional fields above, which
                            ' keep their old value.
                            .Parameters.AddWithValue("@VendorRef_ListID", receipt.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the provider sends as SQL
                            ' NULL.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' Appended after the If block so the column is listed whether the value is
                        ' real or DBNull. That keeps its placeholder in step with the parameter
                        ' added just above.
                        DoesExist += ",VendorRef_ListID=@VendorRef_ListID"

                        ' The FullName is tested on its own, not together with the ListID. An
                        ' empty name with a present ListID therefore stores NULL in this column
                        ' and the ListID in the other.
                        If receipt.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", receipt.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        ' With every optional field before it present, this is the sixth
                        ' parameter. With none of them present, it is the second, right after
                        ' VendorRef_ListID.
                        DoesExist += ",VendorRef_FullName=@VendorRef_FullName"

                        'APAccountRef
                        If receipt.APAccountRef_ListID <> "" Then
                            ' The AP account pair follows the vendor rule: the value is written
                            ' when present and NULL when empty.
                            .Parameters.AddWithValue("@APAccountRef_ListID", receipt.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        ' Always in the SET list, so both AP account columns are rewritten on
                        ' every update.
                        DoesExist += ",APAccountRef_ListID=@APAccountRef_ListID"

                        If receipt.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", receipt.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        ' With all earlier optional fields present, APAccountRef_FullName is the
                        ' eighth parameter. With none of them, it is the fourth.
                        DoesExist += ",APAccountRef_FullName=@APAccountRef_FullName"

                        ' An empty TxnDate leaves the stored date as it is rather than nulling it.
                        If receipt.TxnDate <> "" Then
                            ' TxnDate goes through the same culture-dependent Convert.ToDateTime
                            ' as the timestamps. A date the current culture cannot read throws,
                            ' and the receipt is skipped.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(receipt.TxnDate))
                            ' The assignment is added only in the same branch as its parameter, so
                            ' an empty TxnDate adds neither.
                            DoesExist += ",TxnDate=@TxnDate"
                        End If

                        ' Only non-empty text is parsed. An empty TotalAmount adds no assignment,
                        ' so the stored amount is kept.
                        If receipt.TotalAmount <> "" Then
                            ' Convert.ToDecimal follows the current thread culture, so the decimal
                            ' separator in the text must match it. For example, "12.50" gives 12.5
                            ' under a culture that uses '.' for decimals.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(receipt.TotalAmount))
                            ' With all earlier optional fields present, TotalAmount is the tenth
                            ' parameter.
                            DoesExist += ",TotalAmount=@TotalAmount"
                        End If

                        'CurrencyRef
                        If receipt.CurrencyRef_ListID <> "" Then
                            ' Currency references follow the vendor rule, and an empty ListID
                            ' becomes NULL.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", receipt.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        ' Always listed, so a currency cleared in the receipt is cleared in the
                        ' stored row too.
                        DoesExist += ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If receipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", receipt.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        ' With all earlier optional fields present, CurrencyRef_FullName is the
                        ' twelfth parameter. With none of them, it is the sixth.
                        DoesExist += ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        'LiabilityAccountRef
                        If receipt.LiabilityAccountRef_ListID <> "" Then
                            ' LiabilityAccountRef is the fourth and last reference pair whose
                            ' columns are listed on every update.
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", receipt.LiabilityAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", Convert.DBNull)
                        End If
                        ' Listed whether the value is real or DBNull, keeping the placeholder
                        ' count equal to the parameter count.
                        DoesExist += ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"

                        If receipt.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", receipt.LiabilityAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", Convert.DBNull)
                        End If
                        ' With all earlier optional fields present, this is the fourteenth
                        ' parameter. With none of them, it is the eighth.
                        DoesExist += ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"

                        ' ExchangeRate and TotalAmountInHomeCurrency are only updated when
                        ' present. An empty value keeps whatever was stored before.
                        If receipt.ExchangeRate <> "" Then
                            ' Example: "1.25" becomes 1.25 under a culture that uses '.' for
                            ' decimals. A culture with ',' as the decimal separator reads the same
                            ' text differently or throws.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(receipt.ExchangeRate))
                            ' With all earlier optional fields present, ExchangeRate is the
                            ' fifteenth parameter.
                            DoesExist += ",ExchangeRate=@ExchangeRate"
                        End If

                        If receipt.TotalAmountInHomeCurrency <> "" Then
                            ' Parsed like ExchangeRate. A failure here abandons the whole receipt,
                            ' including the parameters already added to the command.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(receipt.TotalAmountInHomeCurrency))
                            ' With all earlier optional fields present, this is the sixteenth
                            ' parameter.
                            DoesExist += ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' RefNumber follows the reference-field rule: always written, and NULL
                        ' when empty.
                        If receipt.RefNumber <> "" Then
                            ' RefNumber is bound as text as given, without parsing.
                            .Parameters.AddWithValue("@RefNumber", receipt.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' With all earlier optional fields present, RefNumber is the 17th
                        ' parameter. With none of them, it is the ninth.
                        DoesExist += ",RefNumber=@RefNumber"

                        ' Memo is a reserved word in Access SQL, so the column is bracketed in the
                        ' statement. The parameter uses its own name, @FooMemo. Both names must
                        ' stay paired in the same position.
                        If receipt.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", receipt.Memo)
                        Else
                            ' An empty memo stores NULL, replacing any memo kept from an earlier
                            ' load.
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' With all earlier optional fields present, @FooMemo is the 18th
                        ' parameter. With none of them, it is the tenth.
                        DoesExist += ",[Memo]=@FooMemo"

                        ' Only non-empty text is converted, so an empty IsTaxIncluded keeps the
                        ' stored flag.
                        If receipt.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case.
                            ' Text such as "1" or "yes" throws, and the receipt is skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(receipt.IsTaxIncluded))
                            ' Example: "true" or "TRUE" both give True, because the conversion
                            ' ignores letter case.
                            DoesExist += ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        'SalesTaxCodeRef
                        If receipt.SalesTaxCodeRef_ListID <> "" Then
                            ' Unlike the other reference pairs, SalesTaxCodeRef is written only
                            ' when present. An empty value leaves the stored tax code unchanged
                            ' instead of setting it to NULL.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", receipt.SalesTaxCodeRef_ListID)
                            ' With all earlier optional fields present, SalesTaxCodeRef_ListID is
                            ' the 20th parameter.
                            DoesExist += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        ' The ListID and the FullName are guarded separately, so one can be
                        ' updated while the other keeps its stored value.
                        If receipt.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", receipt.SalesTaxCodeRef_FullName)
                            ' With all earlier optional fields present, this is the 21st
                            ' parameter.
                            DoesExist += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is only written when present, so an empty value keeps the
                        ' stored one.
                        If receipt.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as the text it holds, with no GUID parsing, so
                            ' any text is accepted here.
                            .Parameters.AddWithValue("@ExternalGUID", receipt.ExternalGUID)
                            ' With all earlier optional fields present, this is the 22nd
                            ' parameter, the last one before the custom fields.
                            DoesExist += ",ExternalGUID=@ExternalGUID"
                        End If

                        ' All fifteen custom fields are always part of the SET list. Any that are
                        ' empty become NULL, so the stored row always mirrors the receipt's
                        ' current custom fields.
                        If receipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", receipt.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' With every optional field before it present, CustomField1 is the 23rd
                        ' parameter. With none of them present, it is the 11th, after the four
                        ' reference pairs, RefNumber and Memo.
                        DoesExist += ",CustomField1=@CustomField1"

                        If receipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", receipt.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        ' Each custom field adds exactly one parameter, so CustomField2 always
                        ' sits one place after CustomField1: 24th at most and 12th at least.
                        DoesExist += ",CustomField2=@CustomField2"

                        If receipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", receipt.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        ' CustomField3 is the 25th parameter at most and the 13th at least.
                        DoesExist += ",CustomField3=@CustomField3"

                        If receipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", receipt.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        ' CustomField4 is the 26th parameter at most and the 14th at least.
                        DoesExist += ",CustomField4=@CustomField4"

                        If receipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", receipt.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        ' CustomField5 is the 27th parameter at most and the 15th at least.
                        DoesExist += ",CustomField5=@CustomField5"

                        If receipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", receipt.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        ' CustomField6 is the 28th parameter at most and the 16th at least.
                        DoesExist += ",CustomField6=@CustomField6"

                        If receipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", receipt.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        ' CustomField7 is the 29th parameter at most and the 17th at least.
                        DoesExist += ",CustomField7=@CustomField7"

                        If receipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", receipt.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        ' CustomField8 is the 30th parameter at most and the 18th at least.
                        DoesExist += ",CustomField8=@CustomField8"

                        If receipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", receipt.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        ' CustomField9 is the 31st parameter at most and the 19th at least.
                        DoesExist += ",CustomField9=@CustomField9"

                        If receipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", receipt.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        ' CustomField10 is the 32nd parameter at most and the 20th at least.
                        DoesExist += ",CustomField10=@CustomField10"

                        If receipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", receipt.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        ' CustomField11 is the 33rd parameter at most and the 21st at least.
                        DoesExist += ",CustomField11=@CustomField11"

                        If receipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", receipt.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        ' CustomField12 is the 34th parameter at most and the 22nd at least.
                        DoesExist += ",CustomField12=@CustomField12"

                        If receipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", receipt.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        ' CustomField13 is the 35th parameter at most and the 23rd at least.
                        DoesExist += ",CustomField13=@CustomField13"

                        If receipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", receipt.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        ' CustomField14 is the 36th parameter at most and the 24th at least.
                        DoesExist += ",CustomField14=@CustomField14"

                        If receipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", receipt.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' CustomField15 closes the block as the 37th parameter at most and the
                        ' 25th at least. Only UserData, LSData and TxnID can follow it.
                        DoesExist += ",CustomField15=@CustomField15"

                        ' UserData is only written when present. An empty value never overwrites
                        ' stored user data.
                        If receipt.UserData <> "" Then
                            ' UserData is bound as the text it holds, without parsing.
                            .Parameters.AddWithValue("@UserData", receipt.UserData)
                            ' With all earlier optional fields present, UserData is the 38th
                            ' parameter.
                            DoesExist += ",UserData=@UserData"
                        End If

                        ' Both timestamps are parsed a second time here. An empty or unreadable
                        ' TimeCreated or TimeModified throws, and the receipt is logged and
                        ' skipped. When TimeCreated is later than TimeModified, neither branch
                        ' matches and LSData is left out of the statement.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' If the record has just been created then it will be the same as the date modified
                            If DateTime.Parse(receipt.TimeCreated).CompareTo(DateTime.Parse(receipt.TimeModified)) = 0 Then
                                ' Identical creation and modification times mark the receipt as
                                ' "QBAdded".
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                ' With every optional field present, @LSData is the 39th parameter
                                ' and @TxnID is the 40th.
                                DoesExist += ",LSData=@LSData"
                            ElseIf DateTime.Parse(receipt.TimeCreated).CompareTo(DateTime.Parse(receipt.TimeModified)) < 0 Then
                                ' A creation time earlier than the modification time marks the
                                ' receipt as "QBUpdated".
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                ' Only one of the two branches can add @LSData, so the parameter
                                ' appears at most once in the statement.
                                DoesExist += ",LSData=@LSData"
                            End If
                        End If

                        ' Without TimeCreated the SET list would start with a comma.
                        DoesExist = DoesExist.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")

                        ' Added after every SET parameter because WHERE is the final placeholder,
                        ' and positional binding requires the last parameter to be TxnID.
                        If receipt.TxnID <> "" Then
                            ' Example: with no optional field present and
                            ' gSetLSDataQBAddedQBUpdated off, the command carries 26 parameters.
                            ' They are the eight reference values, RefNumber, Memo, the fifteen
                            ' custom fields and this TxnID.
                            .Parameters.AddWithValue("@TxnID", receipt.TxnID)
                            ' The WHERE text is appended after the Replace, so the Replace only
                            ' ever sees the SET part of the statement.
                            DoesExist += " WHERE TxnID=@TxnID"
                        End If

                        ' The update runs on the same oConnAccess that the existence lookup used
                        ' just before it.
                        .Connection = oConnAccess
                        ' As a Text command, the statement runs as written rather than as a stored
                        ' query or a table name.
                        .CommandType = CommandType.Text
                        ' The statement is set only after all parameters exist, so the text and
                        ' the parameter list are built in one pass and stay aligned.
                        .CommandText = DoesExist
                    End With

                    ' The number of rows affected is ignored. gRowsUpdated counts statements that
                    ' ran without throwing, not rows actually changed.
                    commandAccess.ExecuteNonQuery()
                    ' Disposed here only after success. On failure, the catch disposes it instead.
                    commandAccess.Dispose()
                    ' This method only ever adds to gRowsUpdated and never resets it.
                    gRowsUpdated += 1
                Else

                    ' Column and placeholder lists are rebuilt from empty for every receipt.
                    strInsert1 = ""
                    ' Resetting both lists keeps the previous receipt's columns out of this
                    ' statement.
                    strInsert2 = ""

                    ' strInsert1 gathers column names and strInsert2 gathers the matching
                    ' placeholders. Each field appends to both and adds its parameter at the same
                    ' moment, so all three stay in the same order for positional binding.
                    DoesExist = "INSERT INTO itemreceipt ( "
                    'INSERT
                    commandAccess = New OleDbCommand()
                    ' A fresh command for the insert, since the lookup command was disposed above.
                    With commandAccess
                        ' The list must start empty so that the first parameter added belongs to
                        ' the first placeholder.
                        .Parameters.Clear()

                        ' TxnID is the first column and is appended without a leading comma. Every
                        ' column after it brings its own comma.
                        If receipt.TxnID <> "" Then
                            ' @TxnID is first in the parameter list, in strInsert1 and in
                            ' strInsert2, which keeps all three aligned.
                            .Parameters.AddWithValue("@TxnID", receipt.TxnID)
                            strInsert1 += "TxnID"
                            strInsert2 += "@TxnID"
                        End If

                        If receipt.TimeCreated <> "" Then
                            ' Parsed with Convert.ToDateTime, as in the update branch. An
                            ' unreadable value throws before ExecuteNonQuery, so no header row is
                            ' inserted for that receipt.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(receipt.TimeCreated))
                            strInsert1 += ",TimeCreated"
                            strInsert2 += ",@TimeCreated"
                        End If

                        If receipt.TimeModified <> "" Then
                            ' TimeModified is parsed again further down for the LSData comparison,
                            ' and that parse uses the same culture rules.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(receipt.TimeModified))
                            strInsert1 += ",TimeModified"
                            strInsert2 += ",@TimeModified"
                        End If

                        If receipt.EditSequence <> "" Then
                            ' EditSequence is bound as plain text.
                            .Parameters.AddWithValue("@EditSequence", receipt.EditSequence)
                            strInsert1 += ",EditSequence"
                            strInsert2 += ",@EditSequence"
                        End If

                        If receipt.TxnNumber <> "" Then
                            ' Int32.Parse works as in the update: "42" becomes 42, and text
                            ' outside the Int32 range throws and skips the receipt.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(receipt.TxnNumber))
                            strInsert1 += ",TxnNumber"
                            strInsert2 += ",@TxnNumber"
                        End If

                        'VendorRef
                        If receipt.VendorRef_ListID <> "" Then
                            ' On insert, an empty reference field is left out entirely, so the
                            ' column gets the table default. This differs from the update, which
                            ' writes an explicit NULL.
                            .Parameters.AddWithValue("@VendorRef_ListID", receipt.VendorRef_ListID)
                            strInsert1 += ",VendorRef_ListID"
                            ' With all earlier optional fields present, VendorRef_ListID is the
                            ' sixth column.
                            strInsert2 += ",@VendorRef_ListID"
                        End If

                        If receipt.VendorRef_FullName <> "" Then
                            ' VendorRef_FullName is tested on its own, so a row may receive one
                            ' half of the pair without the other.
                            .Parameters.AddWithValue("@VendorRef_FullName", receipt.VendorRef_FullName)
                            strInsert1 += ",VendorRef_FullName"
                            strInsert2 += ",@VendorRef_FullName"
                        End If

                        'APAccountRef
                        If receipt.APAccountRef_ListID <> "" Then
                            ' The AP account ListID is also left out of the insert when empty.
                            .Parameters.AddWithValue("@APAccountRef_ListID", receipt.APAccountRef_ListID)
                            strInsert1 += ",APAccountRef_ListID"
                            strInsert2 += ",@APAccountRef_ListID"
                        End If

                        If receipt.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", receipt.APAccountRef_FullName)
                            strInsert1 += ",APAccountRef_FullName"
                            ' With all earlier optional fields present, APAccountRef_FullName is
                            ' the ninth column.
                            strInsert2 += ",@APAccountRef_FullName"
                        End If


                        ' Dates, amounts and flags are inserted only when present. Each one is
                        ' parsed with the same Convert rules as in the update, and a parse failure
                        ' skips the receipt.
                        If receipt.TxnDate <> "" Then
                            ' TxnDate is parsed with the current culture, the same way as the
                            ' timestamps.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(receipt.TxnDate))
                            strInsert1 += ",TxnDate"
                            ' With all earlier optional fields present, TxnDate is the tenth
                            ' column.
                            strInsert2 += ",@TxnDate"
                        End If

                        If receipt.TotalAmount <> "" Then
                            ' Example: "12.50" becomes 12.5 where '.' is the decimal separator.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(receipt.TotalAmount))
                            strInsert1 += ",TotalAmount"
                            strInsert2 += ",@TotalAmount"
                        End If

                        'CurrencyRef
                        If receipt.CurrencyRef_ListID <> "" Then
                            ' Currency references are left out when empty, like the other
                            ' references in this branch.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", receipt.CurrencyRef_ListID)
                            strInsert1 += ",CurrencyRef_ListID"
                            strInsert2 += ",@CurrencyRef_ListID"
                        End If

                        If receipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", receipt.CurrencyRef_FullName)
                            strInsert1 += ",CurrencyRef_FullName"
                            ' With all earlier optional fields present, CurrencyRef_FullName is
                            ' the thirteenth column.
                            strInsert2 += ",@CurrencyRef_FullName"
                        End If

                        'LiabilityAccountRef
                        If receipt.LiabilityAccountRef_ListID <> "" Then
                            ' The liability account pair follows the same rule: an empty value
                            ' means the column is not listed.
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", receipt.LiabilityAccountRef_ListID)
                            strInsert1 += ",LiabilityAccountRef_ListID"
                            strInsert2 += ",@LiabilityAccountRef_ListID"
                        End If

                        If receipt.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", receipt.LiabilityAccountRef_FullName)
                            strInsert1 += ",LiabilityAccountRef_FullName"
                            ' With all earlier optional fields present,
                            ' LiabilityAccountRef_FullName is the fifteenth column.
                            strInsert2 += ",@LiabilityAccountRef_FullName"
                        End If

                        If receipt.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed with Convert.ToDecimal. A failure skips the
                            ' whole receipt, and no header row is inserted.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(receipt.ExchangeRate))
                            strInsert1 += ",ExchangeRate"
                            strInsert2 += ",@ExchangeRate"
                        End If

                        If receipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(receipt.TotalAmountInHomeCurrency))
                            strInsert1 += ",TotalAmountInHomeCurrency"
                            ' With all earlier optional fields present, TotalAmountInHomeCurrency
                            ' is the 17th column.
                            strInsert2 += ",@TotalAmountInHomeCurrency"
                        End If

                        ' RefNumber is left out of the insert when empty, whereas the update
                        ' branch writes NULL for it.
                        If receipt.RefNumber <> "" Then
                            ' RefNumber is stored as text, with no parsing.
                            .Parameters.AddWithValue("@RefNumber", receipt.RefNumber)
                            strInsert1 += ",RefNumber"
                            strInsert2 += ",@RefNumber"
                        End If

                        If receipt.Memo <> "" Then
                            ' The memo text is bound unchanged.
                            .Parameters.AddWithValue("@FooMemo", receipt.Memo)
                            ' [Memo] is bracketed as a reserved word, as in the update. The
                            ' placeholder is @FooMemo.
                            strInsert1 += ",[Memo]"
                            ' With all earlier optional fields present, [Memo] is the 19th column.
                            strInsert2 += ",@FooMemo"
                        End If

                        If receipt.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean works as in the update: "True" or "false" in any
                            ' letter case converts, and any other text throws.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(receipt.IsTaxIncluded))
                            strInsert1 += ",IsTaxIncluded"
                            strInsert2 += ",@IsTaxIncluded"
                        End If

                        'SalesTaxCodeRef
                        If receipt.SalesTaxCodeRef_ListID <> "" Then
                            ' SalesTaxCodeRef is conditional here, as it is in the update branch.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", receipt.SalesTaxCodeRef_ListID)
                            strInsert1 += ",SalesTaxCodeRef_ListID"
                            strInsert2 += ",@SalesTaxCodeRef_ListID"
                        End If

                        If receipt.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", receipt.SalesTaxCodeRef_FullName)
                            strInsert1 += ",SalesTaxCodeRef_FullName"
                            ' With all earlier optional fields present, SalesTaxCodeRef_FullName
                            ' is the 22nd column.
                            strInsert2 += ",@SalesTaxCodeRef_FullName"
                        End If

                        If receipt.ExternalGUID <> "" Then
                            ' ExternalGUID is copied as text. The items-table pass later writes
                            ' the same value again.
                            .Parameters.AddWithValue("@ExternalGUID", receipt.ExternalGUID)
                            strInsert1 += ",ExternalGUID"
                            ' With all earlier optional fields present, ExternalGUID is the 23rd
                            ' column, the last one before the custom fields.
                            strInsert2 += ",@ExternalGUID"
                        End If

                        ' The fifteen custom fields are always listed in the insert, with DBNull
                        ' for any that are empty. The column list therefore always ends with
                        ' CustomField1 to CustomField15, followed by any optional UserData and
                        ' LSData.
                        If receipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", receipt.CustomField1)
                        Else
                            ' An explicit DBNull makes the column NULL even where the table
                            ' defines a default for it, unlike the optional columns above, which
                            ' take the default when left out.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' With every optional field before it present, CustomField1 is the 24th
                        ' column and the 24th parameter.
                        strInsert1 += ",CustomField1"
                        ' These fifteen columns are always listed, so the column list of this
                        ' insert is never empty.
                        strInsert2 += ",@CustomField1"

                        If receipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", receipt.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        ' CustomField2 is the 25th column at most.
                        strInsert1 += ",CustomField2"
                        strInsert2 += ",@CustomField2"

                        If receipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", receipt.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        ' CustomField3 is the 26th column at most.
                        strInsert1 += ",CustomField3"
                        strInsert2 += ",@CustomField3"

                        If receipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", receipt.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        ' CustomField4 is the 27th column at most.
                        strInsert1 += ",CustomField4"
                        strInsert2 += ",@CustomField4"

                        If receipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", receipt.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        ' CustomField5 is the 28th column at most.
                        strInsert1 += ",CustomField5"
                        strInsert2 += ",@CustomField5"


                        If receipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", receipt.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        ' CustomField6 is the 29th column at most.
                        strInsert1 += ",CustomField6"
                        strInsert2 += ",@CustomField6"

                        If receipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", receipt.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        ' CustomField7 is the 30th column at most.
                        strInsert1 += ",CustomField7"
                        strInsert2 += ",@CustomField7"

                        If receipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", receipt.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        ' CustomField8 is the 31st column at most.
                        strInsert1 += ",CustomField8"
                        strInsert2 += ",@CustomField8"

                        If receipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", receipt.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        ' CustomField9 is the 32nd column at most.
                        strInsert1 += ",CustomField9"
                        strInsert2 += ",@CustomField9"

                        If receipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", receipt.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        ' CustomField10 is the 33rd column at most.
                        strInsert1 += ",CustomField10"
                        strInsert2 += ",@CustomField10"

                        If receipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", receipt.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        ' CustomField11 is the 34th column at most.
                        strInsert1 += ",CustomField11"
                        strInsert2 += ",@CustomField11"

                        If receipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", receipt.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        ' CustomField12 is the 35th column at most.
                        strInsert1 += ",CustomField12"
                        strInsert2 += ",@CustomField12"

                        If receipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", receipt.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        ' CustomField13 is the 36th column at most.
                        strInsert1 += ",CustomField13"
                        strInsert2 += ",@CustomField13"

                        If receipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", receipt.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        ' CustomField14 is the 37th column at most.
                        strInsert1 += ",CustomField14"
                        strInsert2 += ",@CustomField14"

                        If receipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", receipt.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' CustomField15 is the 38th column at most. Only UserData and LSData can
                        ' come after it.
                        strInsert1 += ",CustomField15"
                        strInsert2 += ",@CustomField15"

                        ' UserData is inserted only when present.
                        If receipt.UserData <> "" Then
                            ' UserData is bound as text with no parsing.
                            .Parameters.AddWithValue("@UserData", receipt.UserData)
                            ' With all earlier optional fields present, UserData is the 39th
                            ' column.
                            strInsert1 += ",UserData"
                            strInsert2 += ",@UserData"
                        End If

                        ' The LSData rule matches the update: equal times give "QBAdded", creation
                        ' before modification gives "QBUpdated", and creation after modification
                        ' writes nothing. An empty or unreadable time throws and skips the
                        ' receipt.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' If the record has just been created then it will be the same as the date modified
                            If DateTime.Parse(receipt.TimeCreated).CompareTo(DateTime.Parse(receipt.TimeModified)) = 0 Then
                                ' Example: TimeCreated and TimeModified that parse to the same
                                ' instant give "QBAdded". DateTime.CompareTo compares tick counts
                                ' and ignores the Kind of each value.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                strInsert1 += ",LSData"
                                ' In that case @LSData becomes the last placeholder, 40th at most.
                                strInsert2 += ",@LSData"
                            ElseIf DateTime.Parse(receipt.TimeCreated).CompareTo(DateTime.Parse(receipt.TimeModified)) < 0 Then
                                ' A TimeModified later than TimeCreated gives "QBUpdated" in the
                                ' same last position.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                strInsert1 += ",LSData"
                                strInsert2 += ",@LSData"
                            End If
                        End If

                        ' For example, a receipt with only TxnID and TimeCreated set produces
                        ' "INSERT INTO itemreceipt (
                        ' TxnID,TimeCreated,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TimeCreated,@CustomField1,...,@CustomField15 )".
                        DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                        ' The insert runs on the same oConnAccess that the lookup used.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' The text is set only after both lists are complete, so it matches the
                        ' parameter collection exactly.
                        .CommandText = DoesExist
                    End With

                    ' The number of rows inserted is not read. A statement that ran counts as one
                    ' added row.
                    commandAccess.ExecuteNonQuery()
                    ' Disposed before gRowsAdded is incremented, so the counter moves only after
                    ' the command is finished.
                    commandAccess.Dispose()

                    ' Incremented only after the insert ran without throwing, so a failed receipt
                    ' is not counted.
                    gRowsAdded += 1

                End If

                ' Reports progress as headers written so far, updated plus added, against
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Child-line totals are added only after a successful header write. A receipt that
                ' threw above contributes nothing to them.
                linkedTxnCount += receipt.linkedTxnList.Count
                ' Reached only after a successful write and after RecordEvent. For example, a
                ' receipt with 3 expense lines whose update succeeded adds 3 to expenseLineCount.
                expenseLineCount += receipt.expenseLineRetList.Count
                ' A receipt whose header failed still has its item lines written in the later
                ' pass, but they are not in this total.
                itemLineCount += receipt.itemLineRetList.Count
                ' The group total counts group lines only, so the nested item lines written with
                ' them add nothing here.
                itemGroupLineCount += receipt.itemGroupLineRetList.Count

            Catch ex As Exception
                ' commandAccess may hold the lookup command, the write command, or a command left
                ' from an earlier receipt. Whichever it is, it is disposed here.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log records the TxnID and whatever SQL text had been built when the error
                ' occurred. That may be a partial statement, or empty if the lookup failed.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" + receipt.TxnID + ". " + DoesExist + " " + ex.Message, gMyName, False)
                ' NewError receives TableNameQB, a fixed stage text and the exception message, so
                ' every header failure in this pass is filed under the same stage.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
                ' Moves to the next receipt without adding this receipt's child-line counts to the
                ' totals.
                Continue For
            End Try
        Next

        ' The child tables are reloaded only when this flag is set. The items-table pass further
        ' down runs either way.
        If gSupportSubTablesPopulate Then


            ' Linked-transaction pass. Each receipt has its linkedtxnret rows cleared through
            ' DeleteChildRecordFromDB with its TxnID, then its linked entries reinserted line by
            ' line.
            For Each receipt In _itemReceiptList
                ' Only receipts that have linked entries enter the Try and the cancel check.
                ' Receipts with none go to the Else branch, which runs the clear call without
                ' checking gCancel. Receipts whose header write failed still pass through here.
                If (receipt.linkedTxnList.Count > 0) Then

                    ' One Try per receipt, so a failure stops only this receipt's remaining linked
                    ' entries.
                    Try

                        ' Checked once per receipt, so a cancel request takes effect only between
                        ' receipts, never part-way through one receipt's lines.
                        If gCancel = True Then
                            ' A cancel here means the expense, item-line, group and items-table
                            ' passes never run.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Only need to delete once for linked transactions
                        DeleteChildRecordFromDB("linkedtxnret", receipt.TxnID)

                        ' ChildTableEvent names the table being filled. It is cleared with ""
                        ' after the receipt's lines are done.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' Raised once for each receipt that has linked entries.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' The per-receipt counter restarts at 0 for each receipt and is reported
                        ' against linkedTxnCount.
                        Dim myLinkedTxnCount As Int64 = 0

                        ' The loop walks linkedTxnList in its stored order, and each entry becomes
                        ' one row.
                        For Each linkedTxnItem In receipt.linkedTxnList

                            ' The counter is incremented before the event, so the first entry
                            ' reports 1.
                            myLinkedTxnCount += 1
                            ' Example: two receipts with 3 and 2 linked entries give
                            ' linkedTxnCount 5 and the events (1,5), (2,5), (3,5), then (1,5),
                            ' (2,5), because the counter restarts for the second receipt.
                            RaiseEvent ChildRecordEvent(myLinkedTxnCount, linkedTxnCount)

                            ' Reset for every entry, because the lists still hold the previous
                            ' statement's columns.
                            strInsert1 = ""
                            strInsert2 = ""

                            ' Overwrites DoesExist, so from here on the catch logs this entry's
                            ' statement.
                            DoesExist = "INSERT INTO linkedtxnret ( "
                            'INSERT
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                ' Each entry gets a new command, so this list begins empty for the
                                ' first placeholder.
                                .Parameters.Clear()

                                ' This TxnID comes from the linked entry itself, not from
                                ' receipt.TxnID. TxnID is the first column and carries no leading
                                ' comma.
                                If linkedTxnItem.TxnID <> "" Then
                                    ' With TxnID present, @TxnID is the first parameter and the
                                    ' first placeholder.
                                    .Parameters.AddWithValue("@TxnID", linkedTxnItem.TxnID)
                                    strInsert1 += "TxnID"
                                    strInsert2 += "@TxnID"
                                End If

                                If linkedTxnItem.TxnType <> "" Then
                                    ' TxnType is bound as text.
                                    .Parameters.AddWithValue("@TxnType", linkedTxnItem.TxnType)
                                    strInsert1 += ",TxnType"
                                    strInsert2 += ",@TxnType"
                                End If

                                ' Only non-empty text reaches the date conversion.
                                If linkedTxnItem.TxnDate <> "" Then
                                    ' An unreadable TxnDate or Amount throws, which abandons the
                                    ' remaining linked entries of this receipt.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxnItem.TxnDate))
                                    strInsert1 += ",TxnDate"
                                    strInsert2 += ",@TxnDate"
                                End If

                                If linkedTxnItem.RefNumber <> "" Then
                                    ' RefNumber is stored as text, with no parsing.
                                    .Parameters.AddWithValue("@RefNumber", linkedTxnItem.RefNumber)
                                    strInsert1 += ",RefNumber"
                                    strInsert2 += ",@RefNumber"
                                End If

                                If linkedTxnItem.LinkType <> "" Then
                                    ' LinkType is bound as text.
                                    .Parameters.AddWithValue("@LinkType", linkedTxnItem.LinkType)
                                    strInsert1 += ",LinkType"
                                    strInsert2 += ",@LinkType"
                                End If

                                If linkedTxnItem.Amount <> "" Then
                                    ' Example: "12.50" becomes 12.5 under a culture that uses '.'
                                    ' for decimals.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxnItem.Amount))
                                    strInsert1 += ",Amount"
                                    strInsert2 += ",@Amount"
                                End If

                                ' PARENT_IDKEY is taken from the line object as it stands. This
                                ' method never sets it from receipt.TxnID.
                                If linkedTxnItem.PARENT_IDKEY <> "" Then
                                    ' With all earlier fields present, PARENT_IDKEY is the seventh
                                    ' column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxnItem.PARENT_IDKEY)
                                    strInsert1 += ",PARENT_IDKEY"
                                    strInsert2 += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means the column is left out. Any other value is
                                ' bound as its string form, for example 3 becomes "3".
                                If linkedTxnItem.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is bound as "0", and SeqNum -1 leaves the
                                    ' column out. An entry with every field present therefore
                                    ' yields eight columns.
                                    .Parameters.AddWithValue("@SeqNum", linkedTxnItem.SeqNum.ToString)
                                    strInsert1 += ",SeqNum"
                                    strInsert2 += ",@SeqNum"
                                End If

                                ' Columns and placeholders are joined in the same order in which
                                ' the parameters were added.
                                DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                                ' Every linked-entry insert uses the shared oConnAccess.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                ' The text is set after the parameters, so both describe the same
                                ' columns in the same order.
                                .CommandText = DoesExist
                            End With

                            ' Each entry's insert runs on its own. If a later entry fails, the
                            ' entries already inserted for this receipt stay in the table.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed after each entry, before the next command is created.
                            commandAccess.Dispose()

                        Next
                        ' Signals the end of this receipt's lines for the table. This line is
                        ' skipped when an exception jumps to the catch.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged TxnID is the receipt's rather than the linked entry's, while
                        ' DoesExist shows the entry statement built last.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + receipt.TxnID + ". " + DoesExist + " " + ex.Message, gMyName, False)
                        ' Filed under the same stage text as the header failures.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' The clear call runs even when the receipt has no linked entries. It sits
                    ' outside any Try, so an exception from it is not caught in this method.
                    DeleteChildRecordFromDB("linkedtxnret", receipt.TxnID)
                End If
            Next

            ' Expense-line pass. It follows the same pattern: clear the receipt's expenselineret
            ' rows once, then insert each expense line.
            For Each receipt In _itemReceiptList
                ' As in the linked pass, a cancel is noticed only at receipts that have expense
                ' lines.
                If (receipt.expenseLineRetList.Count > 0) Then

                    ' One Try per receipt covers the cancel check, the clear call and every
                    ' expense line.
                    Try

                        ' A cancel here leaves the item-line, group and items-table passes unrun.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Only need to delete once for expenses
                        DeleteChildRecordFromDB("expenselineret", receipt.TxnID)

                        ' The event text "ExpenseLineRet" names the list, while the rows go to the
                        ' expenselineret table.
                        RaiseEvent ChildTableEvent("ExpenseLineRet")
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        ' Restarts at zero for each receipt, like the linked-entry counter.
                        Dim myexpenseLineCount As Int64 = 0

                        ' Each expense line becomes one row, in list order.
                        For Each expenseLine In receipt.expenseLineRetList

                            myexpenseLineCount += 1
                            ' Example: receipts with 4 and 1 expense lines give the events (1,5)
                            ' to (4,5), then (1,5).
                            RaiseEvent ChildRecordEvent(myexpenseLineCount, expenseLineCount)

                            ' Cleared per line, so the next line's columns start from nothing.
                            strInsert1 = ""
                            strInsert2 = ""

                            ' From here on, a failure logs this expense line's statement.
                            DoesExist = "INSERT INTO expenselineret ( "
                            'INSERT
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                ' A new command has no parameters yet, so the first one added
                                ' lines up with the first placeholder.
                                .Parameters.Clear()

                                ' TxnLineID opens the column list without a comma. Each later
                                ' optional column adds its own.
                                If expenseLine.TxnLineID <> "" Then
                                    ' With TxnLineID present, @TxnLineID is first in all three
                                    ' lists.
                                    .Parameters.AddWithValue("@TxnLineID", expenseLine.TxnLineID)
                                    strInsert1 += "TxnLineID"
                                    strInsert2 += "@TxnLineID"
                                End If

                                If expenseLine.AccountRef_ListID <> "" Then
                                    ' The account reference is bound as text.
                                    .Parameters.AddWithValue("@AccountRef_ListID", expenseLine.AccountRef_ListID)
                                    strInsert1 += ",AccountRef_ListID"
                                    strInsert2 += ",@AccountRef_ListID"
                                End If

                                If expenseLine.AccountRef_FullName <> "" Then
                                    ' The account name is tested separately from its ListID.
                                    .Parameters.AddWithValue("@AccountRef_FullName", expenseLine.AccountRef_FullName)
                                    strInsert1 += ",AccountRef_FullName"
                                    strInsert2 += ",@AccountRef_FullName"
                                End If

                                If expenseLine.Amount <> "" Then
                                    ' Amount is parsed as a decimal under the current culture, and
                                    ' unreadable text ends this receipt's expense lines.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLine.Amount))
                                    strInsert1 += ",Amount"
                                    strInsert2 += ",@Amount"
                                End If

                                ' An empty memo leaves the column out, so it takes the table
                                ' default.
                                If expenseLine.Memo <> "" Then
                                    ' [Memo] is bracketed as a reserved word, with the @FooMemo
                                    ' placeholder kept in the same position.
                                    .Parameters.AddWithValue("@FooMemo", expenseLine.Memo)
                                    strInsert1 += ",[Memo]"
                                    ' With all earlier fields present, [Memo] is the fifth column.
                                    strInsert2 += ",@FooMemo"
                                End If

                                If expenseLine.CustomerRef_ListID <> "" Then
                                    ' The customer reference is stored only when present.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", expenseLine.CustomerRef_ListID)
                                    strInsert1 += ",CustomerRef_ListID"
                                    strInsert2 += ",@CustomerRef_ListID"
                                End If

                                If expenseLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", expenseLine.CustomerRef_FullName)
                                    strInsert1 += ",CustomerRef_FullName"
                                    strInsert2 += ",@CustomerRef_FullName"
                                End If

                                If expenseLine.ClassRef_ListID <> "" Then
                                    ' The class reference follows the same conditional rule.
                                    .Parameters.AddWithValue("@ClassRef_ListID", expenseLine.ClassRef_ListID)
                                    strInsert1 += ",ClassRef_ListID"
                                    strInsert2 += ",@ClassRef_ListID"
                                End If

                                If expenseLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", expenseLine.ClassRef_FullName)
                                    strInsert1 += ",ClassRef_FullName"
                                    strInsert2 += ",@ClassRef_FullName"
                                End If

                                'SalesTaxCodeRef
                                If expenseLine.SalesTaxCodeRef_ListID <> "" Then
                                    ' An expense line's own SalesTaxCodeRef is stored only when
                                    ' present.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLine.SalesTaxCodeRef_ListID)
                                    strInsert1 += ",SalesTaxCodeRef_ListID"
                                    strInsert2 += ",@SalesTaxCodeRef_ListID"
                                End If

                                If expenseLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLine.SalesTaxCodeRef_FullName)
                                    strInsert1 += ",SalesTaxCodeRef_FullName"
                                    strInsert2 += ",@SalesTaxCodeRef_FullName"
                                End If

                                If expenseLine.BillableStatus <> "" Then
                                    ' BillableStatus is bound as text without checking its value.
                                    .Parameters.AddWithValue("@BillableStatus", expenseLine.BillableStatus)
                                    strInsert1 += ",BillableStatus"
                                    strInsert2 += ",@BillableStatus"
                                End If

                                If expenseLine.SalesRepRef_ListID <> "" Then
                                    ' The sales rep reference is stored only when present.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLine.SalesRepRef_ListID)
                                    strInsert1 += ",SalesRepRef_ListID"
                                    strInsert2 += ",@SalesRepRef_ListID"
                                End If

                                If expenseLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLine.SalesRepRef_FullName)
                                    strInsert1 += ",SalesRepRef_FullName"
                                    ' With all earlier fields present, SalesRepRef_FullName is the
                                    ' 14th column.
                                    strInsert2 += ",@SalesRepRef_FullName"
                                End If

                                ' All fifteen custom fields are always listed, with NULL for any
                                ' that are empty, so every expense row carries the full set.
                                If expenseLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", expenseLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' With every optional field before it present, CustomField1 is the
                                ' 15th column of this insert.
                                strInsert1 += ",CustomField1"
                                strInsert2 += ",@CustomField1"

                                If expenseLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", expenseLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField2"
                                ' CustomField2 is the 16th column at most.
                                strInsert2 += ",@CustomField2"

                                If expenseLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", expenseLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField3"
                                ' CustomField3 is the 17th column at most.
                                strInsert2 += ",@CustomField3"

                                If expenseLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", expenseLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField4"
                                ' CustomField4 is the 18th column at most.
                                strInsert2 += ",@CustomField4"

                                If expenseLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", expenseLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField5"
                                ' CustomField5 is the 19th column at most.
                                strInsert2 += ",@CustomField5"


                                If expenseLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", expenseLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField6"
                                ' CustomField6 is the 20th column at most.
                                strInsert2 += ",@CustomField6"

                                If expenseLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", expenseLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField7"
                                ' CustomField7 is the 21st column at most.
                                strInsert2 += ",@CustomField7"

                                If expenseLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", expenseLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField8"
                                ' CustomField8 is the 22nd column at most.
                                strInsert2 += ",@CustomField8"

                                If expenseLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", expenseLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField9"
                                ' CustomField9 is the 23rd column at most.
                                strInsert2 += ",@CustomField9"

                                If expenseLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", expenseLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField10"
                                ' CustomField10 is the 24th column at most.
                                strInsert2 += ",@CustomField10"

                                If expenseLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", expenseLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField11"
                                ' CustomField11 is the 25th column at most.
                                strInsert2 += ",@CustomField11"

                                If expenseLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", expenseLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField12"
                                ' CustomField12 is the 26th column at most.
                                strInsert2 += ",@CustomField12"

                                If expenseLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", expenseLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField13"
                                ' CustomField13 is the 27th column at most.
                                strInsert2 += ",@CustomField13"

                                If expenseLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", expenseLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField14"
                                ' CustomField14 is the 28th column at most.
                                strInsert2 += ",@CustomField14"

                                If expenseLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", expenseLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField15"
                                ' CustomField15 is the 29th column at most.
                                strInsert2 += ",@CustomField15"

                                If expenseLine.PARENT_IDKEY <> "" Then
                                    ' Like the linked entries, the value comes from the line
                                    ' object and not from receipt.TxnID. With all fields present
                                    ' it is the 30th column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", expenseLine.PARENT_IDKEY)
                                    strInsert1 += ",PARENT_IDKEY"
                                    strInsert2 += ",@PARENT_IDKEY"
                                End If

                                ' -1 again means no sequence number is written.
                                If expenseLine.SeqNum <> -1 Then
                                    ' Example: SeqNum 2 is bound as the text "2". Present, it is
                                    ' the 31st and last column.
                                    .Parameters.AddWithValue("@SeqNum", expenseLine.SeqNum.ToString)
                                    strInsert1 += ",SeqNum"
                                    strInsert2 += ",@SeqNum"
                                End If

                                ' A fully filled expense line yields 31 columns, 31 placeholders
                                ' and 31 parameters.
                                DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                                ' Every expense-line insert uses the shared oConnAccess.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = DoesExist
                            End With

                            ' The rows affected are not read.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed per line, so no command stays open across lines.
                            commandAccess.Dispose()

                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops only this receipt's remaining expense lines. Lines
                        ' inserted before the failure remain.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + receipt.TxnID + ". " + DoesExist + " " + ex.Message, gMyName, False)
                        ' The logged TxnID is the receipt's, and DoesExist holds the expense
                        ' statement built last.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' Receipts without expense lines still get the clear call, outside any Try.
                    DeleteChildRecordFromDB("expenselineret", receipt.TxnID)
                End If
            Next

            ' Item-line pass for lines that sit directly on the receipt. Item lines nested in
            ' groups are written in the group pass that follows.
            For Each receipt In _itemReceiptList
                ' Receipts with no direct item lines skip the cancel check and go to the Else
                ' branch.
                If (receipt.itemLineRetList.Count > 0) Then

                    ' A failure inside stops only this receipt's remaining direct item lines.
                    Try

                        ' A cancel here leaves the group and items-table passes unrun.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Only need to delete once for items
                        DeleteChildRecordFromDB("itemlineret", receipt.TxnID)

                        ' The nested lines written in the group pass go to the same table, but
                        ' this event is raised only for direct lines.
                        RaiseEvent ChildTableEvent("ItemLineRet")
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        ' Per-receipt counter, reported against itemLineCount.
                        Dim nItemLineCount As Int64 = 0

                        ' Each direct item line becomes one row, in list order.
                        For Each ItemLine In receipt.itemLineRetList

                            nItemLineCount += 1
                            ' Example: a receipt with 2 direct lines and a group holding 3 nested
                            ' lines gives (1,2) and (2,2) here, and nothing for the nested lines.
                            RaiseEvent ChildRecordEvent(nItemLineCount, itemLineCount)

                            ' Cleared per line so that columns do not carry over.
                            strInsert1 = ""
                            strInsert2 = ""

                            ' From here on, a failure logs this line's statement.
                            DoesExist = "INSERT INTO itemlineret ( "
                            'INSERT
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                ' The new command starts with no parameters, keeping positional
                                ' binding aligned from the first placeholder.
                                .Parameters.Clear()

                                ' TxnLineID is the first column and carries no leading comma.
                                If ItemLine.TxnLineID <> "" Then
                                    ' With TxnLineID present, @TxnLineID is the first column.
                                    .Parameters.AddWithValue("@TxnLineID", ItemLine.TxnLineID)
                                    strInsert1 += "TxnLineID"
                                    strInsert2 += "@TxnLineID"
                                End If

                                If ItemLine.ItemRef_ListID <> "" Then
                                    ' The item reference is stored only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", ItemLine.ItemRef_ListID)
                                    strInsert1 += ",ItemRef_ListID"
                                    strInsert2 += ",@ItemRef_ListID"
                                End If

                                If ItemLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ItemLine.ItemRef_FullName)
                                    strInsert1 += ",ItemRef_FullName"
                                    strInsert2 += ",@ItemRef_FullName"
                                End If

                                If ItemLine.SalesRepRef_ListID <> "" Then
                                    ' The sales rep pair is conditional, like every reference in
                                    ' this insert.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", ItemLine.SalesRepRef_ListID)
                                    strInsert1 += ",SalesRepRef_ListID"
                                    strInsert2 += ",@SalesRepRef_ListID"
                                End If

                                If ItemLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", ItemLine.SalesRepRef_FullName)
                                    strInsert1 += ",SalesRepRef_FullName"
                                    strInsert2 += ",@SalesRepRef_FullName"
                                End If

                                If ItemLine.InvSiteRef_ListID <> "" Then
                                    ' The inventory site pair is stored only when present.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", ItemLine.InvSiteRef_ListID)
                                    strInsert1 += ",InvSiteRef_ListID"
                                    strInsert2 += ",@InvSiteRef_ListID"
                                End If

                                If ItemLine.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", ItemLine.InvSiteRef_FullName)
                                    strInsert1 += ",InvSiteRef_FullName"
                                    strInsert2 += ",@InvSiteRef_FullName"
                                End If

                                If ItemLine.InvSiteLocRef_ListID <> "" Then
                                    ' The site location pair follows the same rule.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", ItemLine.InvSiteLocRef_ListID)
                                    strInsert1 += ",InvSiteLocRef_ListID"
                                    strInsert2 += ",@InvSiteLocRef_ListID"
                                End If

                                If ItemLine.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", ItemLine.InvSiteLocRef_FullName)
                                    strInsert1 += ",InvSiteLocRef_FullName"
                                    strInsert2 += ",@InvSiteLocRef_FullName"
                                End If

                                If ItemLine.SerialNumber <> "" Then
                                    ' SerialNumber is bound as text without validation.
                                    .Parameters.AddWithValue("@SerialNumber", ItemLine.SerialNumber)
                                    strInsert1 += ",SerialNumber"
                                    strInsert2 += ",@SerialNumber"
                                End If

                                If ItemLine.LotNumber <> "" Then
                                    ' LotNumber is bound as text without validation.
                                    .Parameters.AddWithValue("@LotNumber", ItemLine.LotNumber)
                                    strInsert1 += ",LotNumber"
                                    strInsert2 += ",@LotNumber"
                                End If

                                ' DESC is a reserved SQL keyword, so the column is bracketed and
                                ' bound through the @FooDesc placeholder.
                                If ItemLine.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", ItemLine.Desc)
                                    strInsert1 += ",[Desc]"
                                    ' With all earlier fields present, [Desc] is the 12th column.
                                    strInsert2 += ",@FooDesc"
                                End If

                                If ItemLine.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are parsed as decimals with the
                                    ' current culture, and unreadable text throws.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemLine.Quantity))
                                    ' With all earlier fields present, Quantity is the 13th
                                    ' column.
                                    strInsert1 += ",Quantity"
                                    strInsert2 += ",@Quantity"
                                End If

                                If ItemLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", ItemLine.UnitOfMeasure)
                                    strInsert1 += ",UnitOfMeasure"
                                    strInsert2 += ",@UnitOfMeasure"
                                End If

                                If ItemLine.Cost <> "" Then
                                    ' Example: "3.75" becomes 3.75 where '.' is the decimal
                                    ' separator.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ItemLine.Cost))
                                    strInsert1 += ",Cost"
                                    strInsert2 += ",@Cost"
                                End If

                                If ItemLine.Amount <> "" Then
                                    ' With all earlier fields present, Amount is the 16th column.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ItemLine.Amount))
                                    strInsert1 += ",Amount"
                                    strInsert2 += ",@Amount"
                                End If

                                If ItemLine.CustomerRef_ListID <> "" Then
                                    ' The customer pair is stored only when present.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", ItemLine.CustomerRef_ListID)
                                    strInsert1 += ",CustomerRef_ListID"
                                    strInsert2 += ",@CustomerRef_ListID"
                                End If

                                If ItemLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", ItemLine.CustomerRef_FullName)
                                    strInsert1 += ",CustomerRef_FullName"
                                    strInsert2 += ",@CustomerRef_FullName"
                                End If

                                If ItemLine.ClassRef_ListID <> "" Then
                                    ' The class pair is stored only when present.
                                    .Parameters.AddWithValue("@ClassRef_ListID", ItemLine.ClassRef_ListID)
                                    strInsert1 += ",ClassRef_ListID"
                                    strInsert2 += ",@ClassRef_ListID"
                                End If

                                If ItemLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", ItemLine.ClassRef_FullName)
                                    strInsert1 += ",ClassRef_FullName"
                                    strInsert2 += ",@ClassRef_FullName"
                                End If

                                'SalesTaxCodeRef
                                If ItemLine.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's own tax code is stored only when present.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ItemLine.SalesTaxCodeRef_ListID)
                                    strInsert1 += ",SalesTaxCodeRef_ListID"
                                    strInsert2 += ",@SalesTaxCodeRef_ListID"
                                End If

                                If ItemLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ItemLine.SalesTaxCodeRef_FullName)
                                    strInsert1 += ",SalesTaxCodeRef_FullName"
                                    strInsert2 += ",@SalesTaxCodeRef_FullName"
                                End If

                                If ItemLine.BillableStatus <> "" Then
                                    ' BillableStatus is bound as text.
                                    .Parameters.AddWithValue("@BillableStatus", ItemLine.BillableStatus)
                                    strInsert1 += ",BillableStatus"
                                    strInsert2 += ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are stored only when the line
                                ' carries them.
                                If ItemLine.LinkedTxnID <> "" Then
                                    ' LinkedTxnID is bound as text as given.
                                    .Parameters.AddWithValue("@LinkedTxnID", ItemLine.LinkedTxnID)
                                    strInsert1 += ",LinkedTxnID"
                                    strInsert2 += ",@LinkedTxnID"
                                End If

                                If ItemLine.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", ItemLine.LinkedTxnLineID)
                                    strInsert1 += ",LinkedTxnLineID"
                                    ' With all earlier fields present, LinkedTxnLineID is the 25th
                                    ' column.
                                    strInsert2 += ",@LinkedTxnLineID"
                                End If

                                ' All fifteen custom fields are always listed, with NULL for any
                                ' that are empty.
                                If ItemLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ItemLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' With every optional field before it present, CustomField1 is the
                                ' 26th column.
                                strInsert1 += ",CustomField1"
                                strInsert2 += ",@CustomField1"

                                If ItemLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ItemLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField2"
                                ' CustomField2 is the 27th column at most.
                                strInsert2 += ",@CustomField2"

                                If ItemLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ItemLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField3"
                                ' CustomField3 is the 28th column at most.
                                strInsert2 += ",@CustomField3"

                                If ItemLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ItemLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField4"
                                ' CustomField4 is the 29th column at most.
                                strInsert2 += ",@CustomField4"

                                If ItemLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ItemLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField5"
                                ' CustomField5 is the 30th column at most.
                                strInsert2 += ",@CustomField5"


                                If ItemLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ItemLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField6"
                                ' CustomField6 is the 31st column at most.
                                strInsert2 += ",@CustomField6"

                                If ItemLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ItemLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField7"
                                ' CustomField7 is the 32nd column at most.
                                strInsert2 += ",@CustomField7"

                                If ItemLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ItemLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField8"
                                ' CustomField8 is the 33rd column at most.
                                strInsert2 += ",@CustomField8"

                                If ItemLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ItemLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField9"
                                ' CustomField9 is the 34th column at most.
                                strInsert2 += ",@CustomField9"

                                If ItemLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ItemLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField10"
                                ' CustomField10 is the 35th column at most.
                                strInsert2 += ",@CustomField10"

                                If ItemLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ItemLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField11"
                                ' CustomField11 is the 36th column at most.
                                strInsert2 += ",@CustomField11"

                                If ItemLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ItemLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField12"
                                ' CustomField12 is the 37th column at most.
                                strInsert2 += ",@CustomField12"

                                If ItemLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ItemLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField13"
                                ' CustomField13 is the 38th column at most.
                                strInsert2 += ",@CustomField13"

                                If ItemLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ItemLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField14"
                                ' CustomField14 is the 39th column at most.
                                strInsert2 += ",@CustomField14"

                                If ItemLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ItemLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField15"
                                ' CustomField15 is the 40th column at most.
                                strInsert2 += ",@CustomField15"

                                If ItemLine.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the line object. With all fields
                                    ' present, it is the 41st column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ItemLine.PARENT_IDKEY)
                                    strInsert1 += ",PARENT_IDKEY"
                                    strInsert2 += ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when the line has one. Direct
                                ' and grouped item lines share the itemlineret table.
                                If ItemLine.GroupPARENT_IDKEY <> "" Then
                                    ' With all fields present, GroupPARENT_IDKEY is the 42nd
                                    ' column.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", ItemLine.GroupPARENT_IDKEY)
                                    strInsert1 += ",GroupPARENT_IDKEY"
                                    strInsert2 += ",@GroupPARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out of the insert.
                                If ItemLine.SeqNum <> -1 Then
                                    ' A fully filled item line yields 43 columns, with SeqNum
                                    ' last.
                                    .Parameters.AddWithValue("@SeqNum", ItemLine.SeqNum.ToString)
                                    strInsert1 += ",SeqNum"
                                    strInsert2 += ",@SeqNum"
                                End If

                                ' Columns and placeholders are joined in the order in which the
                                ' parameters were added.
                                DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                                ' Every direct item-line insert uses the shared oConnAccess.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = DoesExist
                            End With

                            ' The rows affected are not read. An exception ends this receipt's
                            ' remaining direct lines.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed per line.
                            commandAccess.Dispose()

                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops the remaining item lines of this receipt only.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + receipt.TxnID + ". " + DoesExist + " " + ex.Message, gMyName, False)
                        ' The logged TxnID is the receipt's, and DoesExist holds the item-line
                        ' statement built last.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' Receipts without direct item lines still get the clear call, outside any
                    ' Try.
                    DeleteChildRecordFromDB("itemlineret", receipt.TxnID)
                End If
            Next

            ' Item-group pass. It runs after the direct item-line pass, and each group line is
            ' followed by its own nested item lines.
            For Each receipt In _itemReceiptList
                ' This pass starts only after every receipt's direct item lines are handled, so
                ' direct itemlineret rows already exist when the nested lines are added.
                If (receipt.itemGroupLineRetList.Count > 0) Then

                    ' One Try per receipt covers all of its group lines and their nested lines
                    ' together.
                    Try

                        ' This is the last cancel check before the items-table pass.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        'Only need to delete once for items
                        DeleteChildRecordFromDB("itemgrouplineret", receipt.TxnID)

                        ' The event names the group list. The nested lines written below raise no
                        ' ChildTableEvent of their own.
                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        ' Per-receipt counter, reported against itemGroupLineCount.
                        Dim nItemGroupLineCount As Int64 = 0

                        ' Each group line is written, and its nested lines follow, before the next
                        ' group line starts.
                        For Each ItemGroupLine In receipt.itemGroupLineRetList

                            nItemGroupLineCount += 1
                            ' Example: two receipts with 2 and 3 group lines give (1,5), (2,5),
                            ' then (1,5), (2,5), (3,5).
                            RaiseEvent ChildRecordEvent(nItemGroupLineCount, itemGroupLineCount)

                            ' Cleared per group line.
                            strInsert1 = ""
                            strInsert2 = ""

                            ' From here on, a failure logs this group line's statement until a
                            ' nested line replaces it.
                            DoesExist = "INSERT INTO itemgrouplineret ( "
                            'INSERT
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                ' The new command starts empty, so the first parameter matches the
                                ' first placeholder.
                                .Parameters.Clear()

                                ' TxnLineID is the first column and carries no leading comma. The
                                ' same TxnLineID is passed to DeleteChildRecordFromDB below for
                                ' the nested lines.
                                If ItemGroupLine.TxnLineID <> "" Then
                                    ' With TxnLineID present, @TxnLineID is the first column.
                                    .Parameters.AddWithValue("@TxnLineID", ItemGroupLine.TxnLineID)
                                    strInsert1 += "TxnLineID"
                                    strInsert2 += "@TxnLineID"
                                End If

                                If ItemGroupLine.ItemRef_ListID <> "" Then
                                    ' The item reference is stored only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", ItemGroupLine.ItemRef_ListID)
                                    strInsert1 += ",ItemRef_ListID"
                                    strInsert2 += ",@ItemRef_ListID"
                                End If

                                If ItemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ItemGroupLine.ItemRef_FullName)
                                    strInsert1 += ",ItemRef_FullName"
                                    strInsert2 += ",@ItemRef_FullName"
                                End If

                                If ItemGroupLine.ItemGroupRef_ListID <> "" Then
                                    ' The group reference pair is stored only when present.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", ItemGroupLine.ItemGroupRef_ListID)
                                    strInsert1 += ",ItemGroupRef_ListID"
                                    strInsert2 += ",@ItemGroupRef_ListID"
                                End If

                                If ItemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", ItemGroupLine.ItemGroupRef_FullName)
                                    strInsert1 += ",ItemGroupRef_FullName"
                                    strInsert2 += ",@ItemGroupRef_FullName"
                                End If

                                ' [Desc] is bracketed as a reserved word, with the @FooDesc
                                ' placeholder.
                                If ItemGroupLine.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", ItemGroupLine.Desc)
                                    strInsert1 += ",[Desc]"
                                    ' With all earlier fields present, [Desc] is the sixth column.
                                    strInsert2 += ",@FooDesc"
                                End If

                                If ItemGroupLine.Quantity <> "" Then
                                    ' Example: "2" becomes the decimal 2. Text the current culture
                                    ' cannot read throws.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemGroupLine.Quantity))
                                    strInsert1 += ",Quantity"
                                    strInsert2 += ",@Quantity"
                                End If

                                If ItemGroupLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", ItemGroupLine.UnitOfMeasure)
                                    strInsert1 += ",UnitOfMeasure"
                                    strInsert2 += ",@UnitOfMeasure"
                                End If

                                ' TotalAmount is parsed as a decimal, and unreadable text throws
                                ' and stops this receipt's group lines.
                                If ItemGroupLine.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ItemGroupLine.TotalAmount))
                                    strInsert1 += ",TotalAmount"
                                    ' With all earlier fields present, TotalAmount is the ninth
                                    ' column.
                                    strInsert2 += ",@TotalAmount"
                                End If

                                ' All fifteen custom fields are always listed, with NULL for any
                                ' that are empty.
                                If ItemGroupLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ItemGroupLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' With every optional field before it present, CustomField1 is the
                                ' 10th column of the group insert.
                                strInsert1 += ",CustomField1"
                                strInsert2 += ",@CustomField1"

                                If ItemGroupLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ItemGroupLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField2"
                                ' CustomField2 is the 11th column at most.
                                strInsert2 += ",@CustomField2"

                                If ItemGroupLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ItemGroupLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField3"
                                ' CustomField3 is the 12th column at most.
                                strInsert2 += ",@CustomField3"

                                If ItemGroupLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ItemGroupLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField4"
                                ' CustomField4 is the 13th column at most.
                                strInsert2 += ",@CustomField4"

                                If ItemGroupLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ItemGroupLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField5"
                                ' CustomField5 is the 14th column at most.
                                strInsert2 += ",@CustomField5"


                                If ItemGroupLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ItemGroupLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField6"
                                ' CustomField6 is the 15th column at most.
                                strInsert2 += ",@CustomField6"

                                If ItemGroupLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ItemGroupLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField7"
                                ' CustomField7 is the 16th column at most.
                                strInsert2 += ",@CustomField7"

                                If ItemGroupLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ItemGroupLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField8"
                                ' CustomField8 is the 17th column at most.
                                strInsert2 += ",@CustomField8"

                                If ItemGroupLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ItemGroupLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField9"
                                ' CustomField9 is the 18th column at most.
                                strInsert2 += ",@CustomField9"

                                If ItemGroupLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ItemGroupLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField10"
                                ' CustomField10 is the 19th column at most.
                                strInsert2 += ",@CustomField10"

                                If ItemGroupLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ItemGroupLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField11"
                                ' CustomField11 is the 20th column at most.
                                strInsert2 += ",@CustomField11"

                                If ItemGroupLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ItemGroupLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField12"
                                ' CustomField12 is the 21st column at most.
                                strInsert2 += ",@CustomField12"

                                If ItemGroupLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ItemGroupLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField13"
                                ' CustomField13 is the 22nd column at most.
                                strInsert2 += ",@CustomField13"

                                If ItemGroupLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ItemGroupLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField14"
                                ' CustomField14 is the 23rd column at most.
                                strInsert2 += ",@CustomField14"

                                If ItemGroupLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ItemGroupLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strInsert1 += ",CustomField15"
                                ' CustomField15 is the 24th column at most.
                                strInsert2 += ",@CustomField15"

                                If ItemGroupLine.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the group line object. With all
                                    ' fields present, it is the 25th column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ItemGroupLine.PARENT_IDKEY)
                                    strInsert1 += ",PARENT_IDKEY"
                                    strInsert2 += ",@PARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out of the insert.
                                If ItemGroupLine.SeqNum <> -1 Then
                                    ' A fully filled group line yields 26 columns, with SeqNum
                                    ' last.
                                    .Parameters.AddWithValue("@SeqNum", ItemGroupLine.SeqNum.ToString)
                                    strInsert1 += ",SeqNum"
                                    strInsert2 += ",@SeqNum"
                                End If

                                ' Columns and placeholders are joined in parameter order.
                                DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                                ' Group-line inserts use the shared oConnAccess.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = DoesExist
                            End With

                            ' The group row is inserted before its nested lines, so if a nested
                            ' line fails, the group row is kept without the lines after it.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed before the nested lines reuse commandAccess.
                            commandAccess.Dispose()

                            'Only need to delete once for items
                            DeleteChildRecordFromDB("itemlineret", ItemGroupLine.TxnLineID)

                            ' Nested lines go into itemlineret alongside direct item lines. They
                            ' were cleared just above with the group line's TxnLineID instead of
                            ' receipt.TxnID. No ChildRecordEvent is raised for them.
                            For Each ItemLine In ItemGroupLine.itemLineRetList

                                ' Rebuilt from empty for each nested line, since the outer
                                ' variables still hold the group line's lists.
                                strInsert1 = ""
                                ' Together with the line above, this clears the group line's lists
                                ' before the nested line is built.
                                strInsert2 = ""

                                ' Replaces the group statement in DoesExist, so a nested failure
                                ' logs the nested statement.
                                DoesExist = "INSERT INTO itemlineret ( "
                                'INSERT
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    ' The new command starts empty for the nested line's first
                                    ' placeholder.
                                    .Parameters.Clear()

                                    ' The column order and rules match the direct item-line
                                    ' insert: TxnLineID first, reserved words bracketed, and
                                    ' custom fields always listed.
                                    If ItemLine.TxnLineID <> "" Then
                                        ' With TxnLineID present, the nested line's @TxnLineID is
                                        ' the first column.
                                        .Parameters.AddWithValue("@TxnLineID", ItemLine.TxnLineID)
                                        strInsert1 += "TxnLineID"
                                        strInsert2 += "@TxnLineID"
                                    End If

                                    If ItemLine.ItemRef_ListID <> "" Then
                                        ' The nested line's item reference is stored only when
                                        ' present.
                                        .Parameters.AddWithValue("@ItemRef_ListID", ItemLine.ItemRef_ListID)
                                        strInsert1 += ",ItemRef_ListID"
                                        strInsert2 += ",@ItemRef_ListID"
                                    End If

                                    If ItemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", ItemLine.ItemRef_FullName)
                                        strInsert1 += ",ItemRef_FullName"
                                        strInsert2 += ",@ItemRef_FullName"
                                    End If

                                    If ItemLine.SalesRepRef_ListID <> "" Then
                                        ' The sales rep pair is conditional here too.
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", ItemLine.SalesRepRef_ListID)
                                        strInsert1 += ",SalesRepRef_ListID"
                                        strInsert2 += ",@SalesRepRef_ListID"
                                    End If

                                    If ItemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", ItemLine.SalesRepRef_FullName)
                                        strInsert1 += ",SalesRepRef_FullName"
                                        strInsert2 += ",@SalesRepRef_FullName"
                                    End If

                                    If ItemLine.InvSiteRef_ListID <> "" Then
                                        ' The inventory site pair is stored only when present.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", ItemLine.InvSiteRef_ListID)
                                        strInsert1 += ",InvSiteRef_ListID"
                                        strInsert2 += ",@InvSiteRef_ListID"
                                    End If

                                    If ItemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", ItemLine.InvSiteRef_FullName)
                                        strInsert1 += ",InvSiteRef_FullName"
                                        strInsert2 += ",@InvSiteRef_FullName"
                                    End If

                                    If ItemLine.InvSiteLocRef_ListID <> "" Then
                                        ' The site location pair follows the same rule.
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", ItemLine.InvSiteLocRef_ListID)
                                        strInsert1 += ",InvSiteLocRef_ListID"
                                        strInsert2 += ",@InvSiteLocRef_ListID"
                                    End If

                                    If ItemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", ItemLine.InvSiteLocRef_FullName)
                                        strInsert1 += ",InvSiteLocRef_FullName"
                                        strInsert2 += ",@InvSiteLocRef_FullName"
                                    End If

                                    If ItemLine.SerialNumber <> "" Then
                                        ' SerialNumber is bound as text.
                                        .Parameters.AddWithValue("@SerialNumber", ItemLine.SerialNumber)
                                        strInsert1 += ",SerialNumber"
                                        strInsert2 += ",@SerialNumber"
                                    End If

                                    If ItemLine.LotNumber <> "" Then
                                        ' LotNumber is bound as text.
                                        .Parameters.AddWithValue("@LotNumber", ItemLine.LotNumber)
                                        strInsert1 += ",LotNumber"
                                        strInsert2 += ",@LotNumber"
                                    End If

                                    ' [Desc] is bracketed here too, with the same @FooDesc
                                    ' placeholder.
                                    If ItemLine.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", ItemLine.Desc)
                                        strInsert1 += ",[Desc]"
                                        strInsert2 += ",@FooDesc"
                                    End If

                                    If ItemLine.Quantity <> "" Then
                                        ' Quantity is parsed as a decimal. A failure stops every
                                        ' remaining group of this receipt, not just this group.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemLine.Quantity))
                                        strInsert1 += ",Quantity"
                                        strInsert2 += ",@Quantity"
                                    End If

                                    If ItemLine.UnitOfMeasure <> "" Then
                                        ' UnitOfMeasure is bound as text.
                                        .Parameters.AddWithValue("@UnitOfMeasure", ItemLine.UnitOfMeasure)
                                        strInsert1 += ",UnitOfMeasure"
                                        strInsert2 += ",@UnitOfMeasure"
                                    End If

                                    If ItemLine.Cost <> "" Then
                                        ' Cost is parsed as a decimal under the current culture.
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ItemLine.Cost))
                                        strInsert1 += ",Cost"
                                        strInsert2 += ",@Cost"
                                    End If

                                    If ItemLine.Amount <> "" Then
                                        ' Amount is parsed as a decimal under the current culture.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ItemLine.Amount))
                                        strInsert1 += ",Amount"
                                        strInsert2 += ",@Amount"
                                    End If

                                    If ItemLine.CustomerRef_ListID <> "" Then
                                        ' The customer pair is stored only when present.
                                        .Parameters.AddWithValue("@CustomerRef_ListID", ItemLine.CustomerRef_ListID)
                                        strInsert1 += ",CustomerRef_ListID"
                                        strInsert2 += ",@CustomerRef_ListID"
                                    End If

                                    If ItemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", ItemLine.CustomerRef_FullName)
                                        strInsert1 += ",CustomerRef_FullName"
                                        strInsert2 += ",@CustomerRef_FullName"
                                    End If

                                    If ItemLine.ClassRef_ListID <> "" Then
                                        ' The class pair is stored only when present.
                                        .Parameters.AddWithValue("@ClassRef_ListID", ItemLine.ClassRef_ListID)
                                        strInsert1 += ",ClassRef_ListID"
                                        strInsert2 += ",@ClassRef_ListID"
                                    End If

                                    If ItemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", ItemLine.ClassRef_FullName)
                                        strInsert1 += ",ClassRef_FullName"
                                        strInsert2 += ",@ClassRef_FullName"
                                    End If

                                    'SalesTaxCodeRef
                                    If ItemLine.SalesTaxCodeRef_ListID <> "" Then
                                        ' The nested line's tax code is stored only when present.
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ItemLine.SalesTaxCodeRef_ListID)
                                        strInsert1 += ",SalesTaxCodeRef_ListID"
                                        strInsert2 += ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If ItemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ItemLine.SalesTaxCodeRef_FullName)
                                        strInsert1 += ",SalesTaxCodeRef_FullName"
                                        strInsert2 += ",@SalesTaxCodeRef_FullName"
                                    End If


                                    If ItemLine.BillableStatus <> "" Then
                                        ' BillableStatus is bound as text.
                                        .Parameters.AddWithValue("@BillableStatus", ItemLine.BillableStatus)
                                        strInsert1 += ",BillableStatus"
                                        strInsert2 += ",@BillableStatus"
                                    End If

                                    If ItemLine.LinkedTxnID <> "" Then
                                        ' LinkedTxnID is bound as text.
                                        .Parameters.AddWithValue("@LinkedTxnID", ItemLine.LinkedTxnID)
                                        strInsert1 += ",LinkedTxnID"
                                        strInsert2 += ",@LinkedTxnID"
                                    End If

                                    If ItemLine.LinkedTxnLineID <> "" Then
                                        ' With all earlier fields present, LinkedTxnLineID is the
                                        ' 25th column, as in the direct insert.
                                        .Parameters.AddWithValue("@LinkedTxnLineID", ItemLine.LinkedTxnLineID)
                                        strInsert1 += ",LinkedTxnLineID"
                                        strInsert2 += ",@LinkedTxnLineID"
                                    End If

                                    If ItemLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", ItemLine.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    ' With every optional field before it present, CustomField1 is
                                    ' the 26th column, matching the direct item-line insert.
                                    strInsert1 += ",CustomField1"
                                    strInsert2 += ",@CustomField1"

                                    If ItemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", ItemLine.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField2"
                                    ' CustomField2 is the 27th column at most.
                                    strInsert2 += ",@CustomField2"

                                    If ItemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", ItemLine.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField3"
                                    ' CustomField3 is the 28th column at most.
                                    strInsert2 += ",@CustomField3"

                                    If ItemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", ItemLine.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField4"
                                    ' CustomField4 is the 29th column at most.
                                    strInsert2 += ",@CustomField4"

                                    If ItemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", ItemLine.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField5"
                                    ' CustomField5 is the 30th column at most.
                                    strInsert2 += ",@CustomField5"


                                    If ItemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", ItemLine.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField6"
                                    ' CustomField6 is the 31st column at most.
                                    strInsert2 += ",@CustomField6"

                                    If ItemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", ItemLine.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField7"
                                    ' CustomField7 is the 32nd column at most.
                                    strInsert2 += ",@CustomField7"

                                    If ItemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", ItemLine.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField8"
                                    ' CustomField8 is the 33rd column at most.
                                    strInsert2 += ",@CustomField8"

                                    If ItemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", ItemLine.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField9"
                                    ' CustomField9 is the 34th column at most.
                                    strInsert2 += ",@CustomField9"

                                    If ItemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", ItemLine.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField10"
                                    ' CustomField10 is the 35th column at most.
                                    strInsert2 += ",@CustomField10"

                                    If ItemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", ItemLine.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField11"
                                    ' CustomField11 is the 36th column at most.
                                    strInsert2 += ",@CustomField11"

                                    If ItemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", ItemLine.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField12"
                                    ' CustomField12 is the 37th column at most.
                                    strInsert2 += ",@CustomField12"

                                    If ItemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", ItemLine.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField13"
                                    ' CustomField13 is the 38th column at most.
                                    strInsert2 += ",@CustomField13"

                                    If ItemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", ItemLine.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField14"
                                    ' CustomField14 is the 39th column at most.
                                    strInsert2 += ",@CustomField14"

                                    If ItemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", ItemLine.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    strInsert1 += ",CustomField15"
                                    ' CustomField15 is the 40th column at most.
                                    strInsert2 += ",@CustomField15"

                                    If ItemLine.PARENT_IDKEY <> "" Then
                                        ' The nested line carries its own PARENT_IDKEY from the
                                        ' line object. This method does not fill it from the group
                                        ' or the receipt.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", ItemLine.PARENT_IDKEY)
                                        strInsert1 += ",PARENT_IDKEY"
                                        strInsert2 += ",@PARENT_IDKEY"
                                    End If

                                    If ItemLine.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is taken from the nested line as it
                                        ' stands, 42nd column at most.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", ItemLine.GroupPARENT_IDKEY)
                                        strInsert1 += ",GroupPARENT_IDKEY"
                                        strInsert2 += ",@GroupPARENT_IDKEY"
                                    End If

                                    ' -1 leaves SeqNum out of the nested line's insert.
                                    If ItemLine.SeqNum <> -1 Then
                                        ' A fully filled nested line yields 43 columns, the same
                                        ' count as a direct item line.
                                        .Parameters.AddWithValue("@SeqNum", ItemLine.SeqNum.ToString)
                                        strInsert1 += ",SeqNum"
                                        strInsert2 += ",@SeqNum"
                                    End If

                                    ' The nested line's statement replaces DoesExist, so a later
                                    ' failure logs this statement and not the group line's.
                                    DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                                    ' Nested-line inserts use the shared oConnAccess.
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    ' The text is set after all parameters exist, so it matches
                                    ' them one for one.
                                    .CommandText = DoesExist
                                End With

                                ' One insert runs per nested line, with no progress event.
                                commandAccess.ExecuteNonQuery()
                                ' Disposed per nested line before the next one is built.
                                commandAccess.Dispose()

                            Next

                        Next 'ItemGroupLine

                        ' Reached only when every group line and nested line of this receipt was
                        ' written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure in any group line or nested line abandons the rest of this
                        ' receipt's groups. Rows already inserted remain.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + receipt.TxnID + ". " + DoesExist + " " + ex.Message, gMyName, False)
                        ' The logged TxnID is the receipt's, even when the failure came from a
                        ' nested line.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                        ' Jumps to the next receipt. ChildTableEvent("") is not raised for this
                        ' receipt.
                        Continue For
                    End Try
                Else
                    ' Receipts without group lines still get the clear call for itemgrouplineret,
                    ' outside any Try.
                    DeleteChildRecordFromDB("itemgrouplineret", receipt.TxnID)
                End If
            Next

        End If

        ' The items-table pass runs whether or not the child tables were reloaded. Every receipt
        ' gets one attempt.
        For Each receipt In _itemReceiptList 'ItemReceiptRets
            ' Runs for every receipt, including those whose header or child rows failed earlier.
            Try


                'Add to Items Table
                'Don't clear table of previous records when appending. Need to do individual delete instead.
                RaiseEvent StatusEvent("Sending to database: Item")
                ' A cancel here leaves the receipts not yet reached unregistered in the items
                ' table.
                If gCancel = True Then
                    ' Raised just before leaving. Receipts already handled in this pass keep their
                    ' items rows.
                    RaiseEvent CancelEvent()
                    ' Leaves the method from inside the Try, so no receipt after this one gets an
                    ' items row.
                    Exit Sub
                End If

                ' The receipt's TxnID serves as the items key, the same value written to ListID
                ' below.
                DeleteListRecordFromDB("items", receipt.TxnID, False)

                ' Cleared so that the column lists from the last child statement do not carry into
                ' this insert.
                strInsert1 = ""
                strInsert2 = ""

                ' Overwrites DoesExist with this receipt's items statement, which the catch logs
                ' on failure.
                DoesExist = "INSERT INTO items ( "
                'INSERT
                commandAccess = New OleDbCommand()
                With commandAccess
                    ' The new command starts with no parameters, so @ListID, when present, lines
                    ' up with the first placeholder.
                    .Parameters.Clear()

                    ' An empty TxnID adds no ListID to the insert.
                    If receipt.TxnID <> "" Then
                        ' The items table stores the receipt's TxnID in its ListID column, and it
                        ' is the first column with no leading comma.
                        .Parameters.AddWithValue("@ListID", receipt.TxnID)
                        strInsert1 += "ListID"
                        ' With TxnID present, @ListID is the first placeholder.
                        strInsert2 += "@ListID"
                    End If


                    ' TableName is always written, so each items row records which table the ID
                    ' belongs to.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    ' The value comes from TableNameDB, set outside this method, and is the same
                    ' for every receipt in the call.
                    strInsert1 += ",TableName"
                    strInsert2 += ",@TableName"

                    ' ExternalGUID is copied only when present.
                    If receipt.ExternalGUID <> "" Then
                        ' This is the same ExternalGUID value stored on the header row.
                        .Parameters.AddWithValue("@ExternalGUID", receipt.ExternalGUID)
                        strInsert1 += ",ExternalGUID"
                        ' With all fields present, ExternalGUID is the third and last column.
                        strInsert2 += ",@ExternalGUID"
                    End If

                    ' Example: a receipt with a TxnID and an ExternalGUID gives "INSERT INTO items
                    ' ( ListID,TableName,ExternalGUID ) VALUES ( @ListID,@TableName,@ExternalGUID
                    ' )".
                    DoesExist = DoesExist + strInsert1 + " ) VALUES ( " + strInsert2 + " )"
                    ' The items row is written through the same oConnAccess as every other
                    ' statement in this method.
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    ' The text is set after the parameters, keeping their order aligned.
                    .CommandText = DoesExist
                End With

                ' One items row is inserted per receipt. A failure is logged and the next receipt
                ' continues.
                commandAccess.ExecuteNonQuery()
                ' Disposed only on success. This catch, unlike the first pass's, does not dispose
                ' the command.
                commandAccess.Dispose()


            Catch ex As Exception
                ' Logs the TxnID and the items statement as built so far, then moves on to the
                ' next receipt.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" + receipt.TxnID + ". " + DoesExist + " " + ex.Message, gMyName, False)
                ' This pass files its errors under "Populating MySQL server db" rather than
                ' "Populating Access", so a search for items-table failures in the log has to use
                ' that wording.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                ' Moves to the next receipt, so one failed items row does not stop the rest.
                Continue For
            End Try
        Next

    End Sub

End Class
