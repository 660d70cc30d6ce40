Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client

Partial Public Class ItemReceipts

#Region "Private Methods"

    ''' <summary>
    ''' Writes a batch of item receipts to MySQL in passes over the same list. First comes every
    ''' parent row. Then, if gSupportSubTablesPopulate is set, the linked transactions, expense
    ''' lines, item lines and item group lines for each record, in that order. Last comes one items
    ''' entry per record. Every pass wraps each record in its own Try, so a failure is logged
    ''' through glog and NewError and the loop goes on with the next record. oConnMySQL must already
    ''' be open, because nothing here opens or closes it. No transaction is started here, so
    ''' statements are not grouped.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _itemReceiptList As List(Of ItemReceipt))

        ' The four text buffers live for the whole method and are reused by every pass. updateCmd
        ' always ends up holding the complete statement, whether it is an UPDATE or an INSERT, and
        ' each Catch logs it. It must be reassigned before anything in a Try can throw, or the log
        ' shows the wrong SQL.
        Dim selectCmd As String = ""
        ' updateCmd is rebuilt from a fixed prefix in every branch, so its value when a Catch runs
        ' shows how far that record got.
        Dim updateCmd As String = ""
        ' insertCmd collects the column names of an INSERT and valuesCmd the matching @
        ' placeholders. Both are set to "" at the start of every statement, so nothing carries
        ' over from the previous one. They are joined into updateCmd only once all columns are
        ' known.
        Dim insertCmd As String = ""
        Dim valuesCmd As String = ""
        ' cmd1 is declared once for the whole batch, not per record. It starts at 0, so until a
        ' count query has run, a record goes down the insert branch. After a count has run, its
        ' result stays in cmd1. A later record whose existence check is skipped by the condition
        ' below then reuses that earlier result instead of a fresh one. Anyone moving this
        ' declaration into the loop changes which branch those records take.
        Dim cmd1 As Object = 0
        ' These four totals are summed over the whole batch during the first loop. They are the
        ' second argument of ChildRecordEvent in the child passes.
        Dim LinkedTxnRetCount As Long = 0
        Dim ExpenseLineRetCount As Long = 0
        Dim ItemLineRetCount As Long = 0
        Dim ItemGroupLineRetCount As Long = 0

        'insert or update list
        For Each oItemReceipt In _itemReceiptList

            ' Each record has its own Try. A failed conversion or statement is logged, and the
            ' loop continues with the next record.
            Try

                ' Cancellation is checked once per record, before any database work for it. Exit
                ' Sub leaves the whole method, so records already written stay written. The
                ' child-table and items passes then run for no record at all, including those
                ' whose parent rows were written.
                If gCancel Then
                    ' CancelEvent is raised before leaving, so listeners learn that the run
                    ' stopped. gCancel itself is not cleared here, so it is still set when the
                    ' method returns.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If


                ' Cleared so that, if the count query throws, the error log does not show SQL text
                ' left over from the previous record.
                updateCmd = ""

                ' StatusEvent fires once per record with the same text, before the existence
                ' check, so a listener sees it even for a record that later fails.
                RaiseEvent StatusEvent("Sending to database: ItemReceipt")

                ' The existence check runs when any one of three flags holds: user data support is
                ' on, gAppendData is empty, or the table already has rows. VB's Or evaluates all
                ' three operands; they are plain reads here, so that has no effect. When none of
                ' them holds, no lookup is made and the insert-or-update choice rests on whatever
                ' cmd1 already contains.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' COUNT(*) can exceed 1 if several rows share the TxnID. Any such count leads
                    ' to the UPDATE below, whose WHERE on TxnID alone then changes every one of
                    ' those rows.
                    selectCmd = "SELECT COUNT(*) FROM itemreceipt WHERE TxnID = @TxnID"
                    ' The count is parameterized on TxnID. commandMySQL is a shared field that is
                    ' replaced for every statement, so it refers only to the most recent command.
                    commandMySQL = New MySqlCommand(selectCmd, oConnMySQL)
                    ' AddWithValue infers the parameter type from the .NET value, here a String,
                    ' so TxnID is compared as text.
                    commandMySQL.Parameters.AddWithValue("@TxnID", oItemReceipt.TxnID)
                    ' For COUNT(*) Connector/NET returns a boxed Long, which is stored in cmd1 as
                    ' is. If this call throws, cmd1 keeps its previous value and the Catch skips
                    ' the record.
                    cmd1 = commandMySQL.ExecuteScalar
                    ' Disposing the command does not close oConnMySQL, which every later statement
                    ' in this method reuses.
                    commandMySQL.Dispose()
                End If

                ' The comparison is late bound because cmd1 is an Object. Any positive count takes
                ' the update branch, and 0 takes the insert branch.
                If cmd1 > 0 Then
                    ' Only TimeCreated is appended without a leading comma, and every later SET
                    ' item starts with ",". Without TimeCreated the leading comma is removed
                    ' before the WHERE is added. Keep TimeCreated first and give any column added
                    ' after it a comma prefix. Example with TimeCreated and TimeModified present
                    ' and EditSequence and TxnNumber empty: "UPDATE itemreceipt Set
                    ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,VendorRef_ListID=@VendorRef_ListID,VendorRef_FullName=@VendorRef_FullName,..."
                    ' followed by " WHERE TxnID=@TxnID".
                    updateCmd = "UPDATE itemreceipt Set "
                    ' A fresh command is created with no connection. The connection, type and text
                    ' are set only once the SET list and WHERE clause are complete, just before
                    ' execution.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If oItemReceipt.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current thread culture, so the
                            ' text must be in a form that culture accepts. A FormatException is
                            ' caught below and the record is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItemReceipt.TimeCreated))
                            updateCmd = updateCmd & "TimeCreated=@TimeCreated"
                        End If
                        If oItemReceipt.TimeModified <> "" Then
                            ' TimeModified is set only when present, so an update from a source
                            ' without it keeps the stored time. The same text is parsed again
                            ' below when gSetLSDataQBAddedQBUpdated is on.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItemReceipt.TimeModified))
                            updateCmd = updateCmd & ",TimeModified=@TimeModified"
                        End If
                        If oItemReceipt.EditSequence <> "" Then
                            ' EditSequence is bound as the raw string, with no conversion in this
                            ' code.
                            .Parameters.AddWithValue("@EditSequence", oItemReceipt.EditSequence)
                            updateCmd = updateCmd & ",EditSequence=@EditSequence"
                        End If
                        If oItemReceipt.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers within Int32. "123" works,
                            ' "12.0" throws FormatException and "3000000000" throws
                            ' OverflowException. Either way the record is logged as failed and
                            ' written nowhere in this pass.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oItemReceipt.TxnNumber))
                            ' TxnNumber is sent as an Int32 parameter, so MySQL receives a number
                            ' rather than text for this column.
                            updateCmd = updateCmd & ",TxnNumber=@TxnNumber"
                        End If
                        ' In the update, the reference columns, RefNumber, Memo and the custom
                        ' fields always appear in the SET list. An empty source value is written
                        ' as NULL, so clearing the field at the source clears it here. Dates,
                        ' amounts, TxnNumber, EditSequence, IsTaxIncluded, the sales tax code,
                        ' ExternalGUID and UserData are set only when present, so an empty value
                        ' leaves the stored column as it was. When adding a field, decide which of
                        ' these two groups it belongs to.
                        If oItemReceipt.VendorRef_ListID <> "" Then
                            ' When the value is present the raw string is bound. When it is empty
                            ' the parameter is still added, so the name that the SET clause always
                            ' lists has a value to bind to.
                            .Parameters.AddWithValue("@VendorRef_ListID", oItemReceipt.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the provider sends as SQL
                            ' NULL.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' The column is appended outside the If, so it appears in every UPDATE.
                        ' Together with the other always-written columns, this means the SET list
                        ' is never empty even when every optional field is missing.
                        updateCmd = updateCmd & ",VendorRef_ListID=@VendorRef_ListID"
                        If oItemReceipt.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", oItemReceipt.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",VendorRef_FullName=@VendorRef_FullName"
                        If oItemReceipt.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", oItemReceipt.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",APAccountRef_ListID=@APAccountRef_ListID"
                        If oItemReceipt.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", oItemReceipt.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",APAccountRef_FullName=@APAccountRef_FullName"
                        ' TxnDate goes through the same culture-dependent parse as the time
                        ' stamps. When it is absent, the stored date is kept.
                        If oItemReceipt.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oItemReceipt.TxnDate))
                            updateCmd = updateCmd & ",TxnDate=@TxnDate"
                        End If
                        If oItemReceipt.TotalAmount <> "" Then
                            ' Convert.ToDecimal also parses with the current culture, so the
                            ' decimal separator in the text must match that culture's.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oItemReceipt.TotalAmount))
                            updateCmd = updateCmd & ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency reference follows the always-written rule, so an empty
                        ' value clears any stored currency reference in the row.
                        If oItemReceipt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oItemReceipt.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If oItemReceipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oItemReceipt.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' Liability account references are also always written, as NULL when
                        ' empty.
                        If oItemReceipt.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", oItemReceipt.LiabilityAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                        If oItemReceipt.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", oItemReceipt.LiabilityAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                        If oItemReceipt.ExchangeRate <> "" Then
                            ' Under a culture that uses "." for decimals, Convert.ToDecimal reads
                            ' "1,5" with "," as a group separator and gives 15, not 1.5. The
                            ' exchange rate must therefore use the separators of the current
                            ' culture.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oItemReceipt.ExchangeRate))
                            updateCmd = updateCmd & ",ExchangeRate=@ExchangeRate"
                        End If
                        If oItemReceipt.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total follows the same present-only rule as
                            ' TotalAmount, so an empty value keeps the stored figure.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oItemReceipt.TotalAmountInHomeCurrency))
                            updateCmd = updateCmd & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If oItemReceipt.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oItemReceipt.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",RefNumber=@RefNumber"
                        If oItemReceipt.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oItemReceipt.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",Memo=@Memo"
                        If oItemReceipt.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case and with surrounding whitespace. "1" or "0" throws
                            ' FormatException and fails the record.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oItemReceipt.IsTaxIncluded))
                            updateCmd = updateCmd & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If oItemReceipt.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oItemReceipt.SalesTaxCodeRef_ListID)
                            updateCmd = updateCmd & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If oItemReceipt.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oItemReceipt.SalesTaxCodeRef_FullName)
                            updateCmd = updateCmd & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is written only when present, so an update keeps a stored
                        ' ExternalGUID when the source sends none.
                        If oItemReceipt.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oItemReceipt.ExternalGUID)
                            updateCmd = updateCmd & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' All fifteen custom fields are always set, to NULL when empty, so every
                        ' update replaces the stored custom values for this TxnID.
                        If oItemReceipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oItemReceipt.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField1=@CustomField1"
                        If oItemReceipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItemReceipt.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField2=@CustomField2"
                        If oItemReceipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItemReceipt.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField3=@CustomField3"
                        If oItemReceipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItemReceipt.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField4=@CustomField4"
                        If oItemReceipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItemReceipt.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField5=@CustomField5"
                        If oItemReceipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItemReceipt.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField6=@CustomField6"
                        If oItemReceipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItemReceipt.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField7=@CustomField7"
                        If oItemReceipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItemReceipt.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField8=@CustomField8"
                        If oItemReceipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItemReceipt.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField9=@CustomField9"
                        If oItemReceipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItemReceipt.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField10=@CustomField10"
                        If oItemReceipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItemReceipt.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField11=@CustomField11"
                        If oItemReceipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItemReceipt.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField12=@CustomField12"
                        If oItemReceipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItemReceipt.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField13=@CustomField13"
                        If oItemReceipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItemReceipt.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField14=@CustomField14"
                        If oItemReceipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItemReceipt.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        updateCmd = updateCmd & ",CustomField15=@CustomField15"
                        ' UserData is written only when non-empty, so an update never clears an
                        ' existing UserData value.
                        If oItemReceipt.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oItemReceipt.UserData)
                            updateCmd = updateCmd & ",UserData=@UserData"
                        End If
                        ' With this flag on, TimeCreated and TimeModified are both parsed
                        ' unconditionally, unlike the guarded conversions above. An empty or
                        ' unparsable value throws here, and the whole record is logged as failed.
                        ' Equal times mark the row QBAdded, and a later TimeModified marks it
                        ' QBUpdated. A TimeModified earlier than TimeCreated sets neither, so
                        ' LSData is left unchanged on update and left out of the insert. Example:
                        ' created 10:00:00 and modified 10:00:00 gives QBAdded; modified 10:05:00
                        ' gives QBUpdated.
                        If gSetLSDataQBAddedQBUpdated Then
                            ' DateTime.Parse reads the text with the current culture, as
                            ' Convert.ToDateTime does above. A string carrying a UTC offset is
                            ' converted to local time before the comparison. Each test parses both
                            ' strings again, so a record can go through up to four parses here.
                            If DateTime.Parse(oItemReceipt.TimeCreated) = DateTime.Parse(oItemReceipt.TimeModified) Then
                                ' LSData is bound as one of two fixed strings and is appended last
                                ' in the SET list, after UserData.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                updateCmd = updateCmd & ",LSData=@LSData"
                            ElseIf DateTime.Parse(oItemReceipt.TimeCreated) < DateTime.Parse(oItemReceipt.TimeModified) Then
                                ' QBUpdated is set only when TimeModified is strictly later,
                                ' because equal times were already caught by the first test.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                updateCmd = updateCmd & ",LSData=@LSData"
                            End If
                        End If
                        ' Replace matches only the exact prefix with a comma right after "Set ".
                        ' Example without TimeCreated: "UPDATE itemreceipt Set
                        ' ,TimeModified=@TimeModified,..." becomes "UPDATE itemreceipt Set
                        ' TimeModified=@TimeModified,...". With TimeCreated present, the prefix
                        ' has no comma and the text is unchanged. If the prefix text above
                        ' changes, this string must change with it.
                        updateCmd = updateCmd.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")
                        ' The WHERE clause must come after every SET item, so nothing may be
                        ' appended to updateCmd after this.
                        If oItemReceipt.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", oItemReceipt.TxnID)
                            updateCmd = updateCmd & " WHERE TxnID=@TxnID"
                        End If
                        ' Connector/NET throws on execute unless oConnMySQL is already open.
                        .Connection = oConnMySQL
                        ' CommandType.Text runs CommandText as a SQL statement rather than as a
                        ' stored procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned last, from the text built above, after every
                        ' parameter it names has been added.
                        .CommandText = updateCmd
                    End With
                    ' If ExecuteNonQuery throws, the counter below is skipped and the Catch logs
                    ' the UPDATE text with this record's TxnID.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counted once per executed statement. The row count returned by
                    ' ExecuteNonQuery is not checked, so an update that matched no row still
                    ' counts as updated.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    ' Clearing both buffers keeps the previous record's columns out of this
                    ' INSERT. They must start empty because the first column is added without a
                    ' comma.
                    insertCmd = ""
                    valuesCmd = ""
                    'add the itemreceipt details to the table
                    updateCmd = "INSERT INTO itemreceipt ( "
                    ' Only TxnID is added without a leading comma, so the column and VALUES lists
                    ' are well formed only when TxnID is non-empty. insertCmd and valuesCmd must
                    ' grow in step, because the nth column pairs with the nth placeholder.
                    ' Parameters are bound by name, so their own order does not matter. Example
                    ' with only TxnID, TimeCreated and TxnDate present: "INSERT INTO itemreceipt (
                    ' TxnID,TimeCreated,TxnDate,CustomField1,...,CustomField15 ) VALUES (
                    ' @TxnID,@TimeCreated,@TxnDate,@CustomField1,...,@CustomField15 )".
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If oItemReceipt.TxnID <> "" Then
                            ' TxnID is bound as a string, as in the count query, so the inserted
                            ' key is the same text that later existence checks compare against.
                            .Parameters.AddWithValue("@TxnID", oItemReceipt.TxnID)
                            insertCmd = insertCmd & "TxnID"
                            valuesCmd = valuesCmd & "@TxnID"
                        End If
                        If oItemReceipt.TimeCreated <> "" Then
                            ' Times are parsed the same way as in the update branch. A parse
                            ' failure throws before the INSERT runs, so nothing of this record
                            ' reaches itemreceipt.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItemReceipt.TimeCreated))
                            insertCmd = insertCmd & ",TimeCreated"
                            valuesCmd = valuesCmd & ",@TimeCreated"
                        End If
                        If oItemReceipt.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItemReceipt.TimeModified))
                            insertCmd = insertCmd & ",TimeModified"
                            valuesCmd = valuesCmd & ",@TimeModified"
                        End If
                        If oItemReceipt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oItemReceipt.EditSequence)
                            insertCmd = insertCmd & ",EditSequence"
                            valuesCmd = valuesCmd & ",@EditSequence"
                        End If
                        If oItemReceipt.TxnNumber <> "" Then
                            ' TxnNumber goes through the same Integer.Parse as in the update, so
                            ' the same inputs fail here.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oItemReceipt.TxnNumber))
                            insertCmd = insertCmd & ",TxnNumber"
                            valuesCmd = valuesCmd & ",@TxnNumber"
                        End If
                        ' On insert, an empty reference value leaves its column out of the
                        ' statement rather than binding NULL, so the column takes its default. The
                        ' update branch writes NULL for the same columns instead.
                        If oItemReceipt.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", oItemReceipt.VendorRef_ListID)
                            insertCmd = insertCmd & ",VendorRef_ListID"
                            valuesCmd = valuesCmd & ",@VendorRef_ListID"
                        End If
                        If oItemReceipt.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", oItemReceipt.VendorRef_FullName)
                            insertCmd = insertCmd & ",VendorRef_FullName"
                            valuesCmd = valuesCmd & ",@VendorRef_FullName"
                        End If
                        If oItemReceipt.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", oItemReceipt.APAccountRef_ListID)
                            insertCmd = insertCmd & ",APAccountRef_ListID"
                            valuesCmd = valuesCmd & ",@APAccountRef_ListID"
                        End If
                        If oItemReceipt.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", oItemReceipt.APAccountRef_FullName)
                            insertCmd = insertCmd & ",APAccountRef_FullName"
                            valuesCmd = valuesCmd & ",@APAccountRef_FullName"
                        End If
                        If oItemReceipt.TxnDate <> "" Then
                            ' On insert, TxnDate is left out when empty, like the time stamps, so
                            ' the column takes its default.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oItemReceipt.TxnDate))
                            insertCmd = insertCmd & ",TxnDate"
                            valuesCmd = valuesCmd & ",@TxnDate"
                        End If
                        If oItemReceipt.TotalAmount <> "" Then
                            ' Amounts are sent as Decimal parameters on insert too. An empty
                            ' amount leaves the column out rather than sending 0.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oItemReceipt.TotalAmount))
                            insertCmd = insertCmd & ",TotalAmount"
                            valuesCmd = valuesCmd & ",@TotalAmount"
                        End If
                        If oItemReceipt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oItemReceipt.CurrencyRef_ListID)
                            insertCmd = insertCmd & ",CurrencyRef_ListID"
                            valuesCmd = valuesCmd & ",@CurrencyRef_ListID"
                        End If
                        If oItemReceipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oItemReceipt.CurrencyRef_FullName)
                            insertCmd = insertCmd & ",CurrencyRef_FullName"
                            valuesCmd = valuesCmd & ",@CurrencyRef_FullName"
                        End If
                        If oItemReceipt.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", oItemReceipt.LiabilityAccountRef_ListID)
                            insertCmd = insertCmd & ",LiabilityAccountRef_ListID"
                            valuesCmd = valuesCmd & ",@LiabilityAccountRef_ListID"
                        End If
                        If oItemReceipt.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", oItemReceipt.LiabilityAccountRef_FullName)
                            insertCmd = insertCmd & ",LiabilityAccountRef_FullName"
                            valuesCmd = valuesCmd & ",@LiabilityAccountRef_FullName"
                        End If
                        If oItemReceipt.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oItemReceipt.ExchangeRate))
                            insertCmd = insertCmd & ",ExchangeRate"
                            valuesCmd = valuesCmd & ",@ExchangeRate"
                        End If
                        If oItemReceipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oItemReceipt.TotalAmountInHomeCurrency))
                            insertCmd = insertCmd & ",TotalAmountInHomeCurrency"
                            valuesCmd = valuesCmd & ",@TotalAmountInHomeCurrency"
                        End If
                        If oItemReceipt.RefNumber <> "" Then
                            ' On insert, RefNumber and Memo are listed only when present, whereas
                            ' the update always lists them. An empty value leaves these columns at
                            ' their defaults.
                            .Parameters.AddWithValue("@RefNumber", oItemReceipt.RefNumber)
                            insertCmd = insertCmd & ",RefNumber"
                            valuesCmd = valuesCmd & ",@RefNumber"
                        End If
                        If oItemReceipt.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oItemReceipt.Memo)
                            insertCmd = insertCmd & ",Memo"
                            valuesCmd = valuesCmd & ",@Memo"
                        End If
                        If oItemReceipt.IsTaxIncluded <> "" Then
                            ' The same Convert.ToBoolean rule applies here, so only text reading
                            ' True or False gets through.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oItemReceipt.IsTaxIncluded))
                            insertCmd = insertCmd & ",IsTaxIncluded"
                            valuesCmd = valuesCmd & ",@IsTaxIncluded"
                        End If
                        If oItemReceipt.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oItemReceipt.SalesTaxCodeRef_ListID)
                            insertCmd = insertCmd & ",SalesTaxCodeRef_ListID"
                            valuesCmd = valuesCmd & ",@SalesTaxCodeRef_ListID"
                        End If
                        If oItemReceipt.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oItemReceipt.SalesTaxCodeRef_FullName)
                            insertCmd = insertCmd & ",SalesTaxCodeRef_FullName"
                            valuesCmd = valuesCmd & ",@SalesTaxCodeRef_FullName"
                        End If
                        If oItemReceipt.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as the raw string. The items pass at the
                            ' end writes the same value again into the items table.
                            .Parameters.AddWithValue("@ExternalGUID", oItemReceipt.ExternalGUID)
                            insertCmd = insertCmd & ",ExternalGUID"
                            valuesCmd = valuesCmd & ",@ExternalGUID"
                        End If
                        ' Custom fields are always listed and bound to NULL when empty, so the
                        ' insert column list always ends with all fifteen of them, followed only
                        ' by UserData and LSData when those apply.
                        If oItemReceipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oItemReceipt.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The custom-field column is added after the If rather than inside it, so
                        ' it is listed whether or not the field has text.
                        insertCmd = insertCmd & ",CustomField1"
                        valuesCmd = valuesCmd & ",@CustomField1"

                        If oItemReceipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItemReceipt.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField2"
                        valuesCmd = valuesCmd & ",@CustomField2"

                        If oItemReceipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItemReceipt.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField3"
                        valuesCmd = valuesCmd & ",@CustomField3"

                        If oItemReceipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItemReceipt.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField4"
                        valuesCmd = valuesCmd & ",@CustomField4"

                        If oItemReceipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItemReceipt.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField5"
                        valuesCmd = valuesCmd & ",@CustomField5"

                        If oItemReceipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItemReceipt.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField6"
                        valuesCmd = valuesCmd & ",@CustomField6"

                        If oItemReceipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItemReceipt.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField7"
                        valuesCmd = valuesCmd & ",@CustomField7"

                        If oItemReceipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItemReceipt.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField8"
                        valuesCmd = valuesCmd & ",@CustomField8"

                        If oItemReceipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItemReceipt.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField9"
                        valuesCmd = valuesCmd & ",@CustomField9"

                        If oItemReceipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItemReceipt.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField10"
                        valuesCmd = valuesCmd & ",@CustomField10"

                        If oItemReceipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItemReceipt.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField11"
                        valuesCmd = valuesCmd & ",@CustomField11"

                        If oItemReceipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItemReceipt.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField12"
                        valuesCmd = valuesCmd & ",@CustomField12"

                        If oItemReceipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItemReceipt.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField13"
                        valuesCmd = valuesCmd & ",@CustomField13"

                        If oItemReceipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItemReceipt.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField14"
                        valuesCmd = valuesCmd & ",@CustomField14"

                        If oItemReceipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItemReceipt.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        insertCmd = insertCmd & ",CustomField15"
                        valuesCmd = valuesCmd & ",@CustomField15"

                        If oItemReceipt.UserData <> "" Then
                            ' UserData comes after the custom fields, so when present it sits
                            ' between CustomField15 and any LSData column.
                            .Parameters.AddWithValue("@UserData", oItemReceipt.UserData)
                            insertCmd = insertCmd & ",UserData"
                            valuesCmd = valuesCmd & ",@UserData"
                        End If
                        ' Same rule as the update branch. Both times are parsed even when empty. A
                        ' TimeModified earlier than TimeCreated adds no LSData column, so LSData
                        ' takes its default.
                        If gSetLSDataQBAddedQBUpdated Then
                            ' The parse and comparison match the update branch exactly, so a
                            ' record gets the same LSData value whether it is inserted or updated.
                            If DateTime.Parse(oItemReceipt.TimeCreated) = DateTime.Parse(oItemReceipt.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                insertCmd = insertCmd & ",LSData"
                                valuesCmd = valuesCmd & ",@LSData"
                            ElseIf DateTime.Parse(oItemReceipt.TimeCreated) < DateTime.Parse(oItemReceipt.TimeModified) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                insertCmd = insertCmd & ",LSData"
                                valuesCmd = valuesCmd & ",@LSData"
                            End If
                        End If
                        ' updateCmd already holds "INSERT INTO itemreceipt ( ". After this line it
                        ' is the full statement that the Catch logs if execution fails.
                        updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = updateCmd
                    End With
                    ' A failure here skips gRowsAdded and the child totals below, so this record's
                    ' lines are left out of the ChildRecordEvent totals.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' gRowsAdded and gRowsUpdated are never reset in this method, so they keep
                    ' counting across calls, and the progress sum includes anything counted
                    ' before.
                    gRowsAdded = gRowsAdded + 1

                End If

                ' Progress is reported as rows added plus rows updated against gtotalRecord. A
                ' failed record is counted in neither, so the reported figure can end below the
                ' total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These totals grow only for records whose parent row was written, because the
                ' statements sit after the write inside the Try. They later serve as the
                ' denominator for ChildRecordEvent. Each child list must be non-Nothing. A
                ' NullReferenceException here is logged as a failure of a record whose row was
                ' already written and whose progress was already reported.
                LinkedTxnRetCount = LinkedTxnRetCount + oItemReceipt.linkedTxnList.Count
                ExpenseLineRetCount = ExpenseLineRetCount + oItemReceipt.expenseLineRetList.Count
                ItemLineRetCount = ItemLineRetCount + oItemReceipt.itemLineRetList.Count
                ItemGroupLineRetCount = ItemGroupLineRetCount + oItemReceipt.itemGroupLineRetList.Count

            Catch ex As Exception
                ' The Nothing check covers the case where no command has been created yet. The
                ' command may already have been disposed in the Try, and IDisposable allows
                ' Dispose to be called more than once.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log entry carries the TxnID and the SQL text last built. Values are not in
                ' it, because they travel as parameters rather than inside the SQL string.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oItemReceipt.TxnID & ". " & updateCmd & " " & ex.Message, gMyName, False)
                ' Errors are filed under TableNameQB, while the items entries below record
                ' TableNameDB.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        ' All four child tables are written only when gSupportSubTablesPopulate is set. Otherwise
        ' only parent rows and items entries are written.
        If gSupportSubTablesPopulate Then

            ' This pass runs over every record in the list, including those whose parent row
            ' failed in the first loop. Child rows can therefore be written for a TxnID that has
            ' no itemreceipt row. The same holds for the expense, item and item group passes
            ' below.
            For Each oItemReceipt In _itemReceiptList
                ' A record whose list is empty only has the rows already stored for it in
                ' linkedtxnret deleted. The expense, item and item group passes follow the same
                ' rule for their own tables.
                If oItemReceipt.linkedTxnList.Count > 0 Then
                    ' The Try covers the delete and all the inserts for one record, so one bad
                    ' line stops only that record's remaining lines in this table.
                    Try
                        'first delete all current child linkedTxns from linkedtxnret table
                        If gCancel Then
                            ' The cancel check comes before the delete, so cancelling never leaves
                            ' a record with its old rows deleted and its new ones missing. It is
                            ' checked per record only, never between individual lines.
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the later child passes and the items pass
                            ' for every record, including the current one.
                            Exit Sub
                        End If

                        ' Existing rows are replaced, not merged: the delete comes first, then
                        ' every line in the list is inserted. No transaction groups the delete
                        ' with the inserts. If an insert throws, the delete stands and only the
                        ' lines inserted before the failure remain. The Catch then skips the rest
                        ' of this record's lines and moves on to the next record.
                        DeleteChildRecordFromDB("linkedtxnret", oItemReceipt.TxnID)

                        ' ChildTableEvent is raised once per record that has lines, after the
                        ' delete. A batch of three such records raises it three times with this
                        ' name and, when every line succeeds, three times with "".
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' The line counter restarts for each record, so ChildRecordEvent reports 1
                        ' to n within this record's list.
                        Dim linkedTxnCount As Long = 0

                        For Each oLinkedTxn In oItemReceipt.linkedTxnList

                            ' Worked example: records A and B have 2 and 3 linked transactions and
                            ' both parents were written, so LinkedTxnRetCount is 5 and the events
                            ' are (1,5), (2,5), (1,5), (2,5), (3,5). If A's parent failed in the
                            ' first loop, the total is 3, yet A's lines still report (1,3) and
                            ' (2,3).
                            linkedTxnCount = linkedTxnCount + 1

                            ' A line's position within this record is reported against the total
                            ' gathered across all records in the first loop.
                            RaiseEvent ChildRecordEvent(linkedTxnCount, LinkedTxnRetCount)

                            ' Both buffers restart for each line, so one line's columns never leak
                            ' into the next INSERT.
                            insertCmd = ""
                            valuesCmd = ""
                            'add the linkedTxn details to the db
                            updateCmd = "INSERT INTO linkedtxnret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnID is the only column here without a leading comma, so the
                                ' statement is well formed only when the linked entry has a TxnID.
                                If oLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", oLinkedTxn.TxnID)
                                    insertCmd = insertCmd & "TxnID"
                                    valuesCmd = valuesCmd & "@TxnID"
                                End If
                                ' Each optional column is appended with a leading comma in both
                                ' lists, so a column and the placeholder at the same position
                                ' always belong together.
                                If oLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", oLinkedTxn.TxnType)
                                    insertCmd = insertCmd & ",TxnType"
                                    valuesCmd = valuesCmd & ",@TxnType"
                                End If
                                If oLinkedTxn.TxnDate <> "" Then
                                    ' Linked transaction dates and amounts are parsed with the
                                    ' current culture. A throw ends this record's linked lines,
                                    ' keeping those inserted so far.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oLinkedTxn.TxnDate))
                                    insertCmd = insertCmd & ",TxnDate"
                                    valuesCmd = valuesCmd & ",@TxnDate"
                                End If
                                If oLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", oLinkedTxn.RefNumber)
                                    insertCmd = insertCmd & ",RefNumber"
                                    valuesCmd = valuesCmd & ",@RefNumber"
                                End If
                                If oLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", oLinkedTxn.LinkType)
                                    insertCmd = insertCmd & ",LinkType"
                                    valuesCmd = valuesCmd & ",@LinkType"
                                End If
                                If oLinkedTxn.Amount <> "" Then
                                    ' Amount is sent as a Decimal. An empty Amount leaves the
                                    ' column out.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oLinkedTxn.Amount))
                                    insertCmd = insertCmd & ",Amount"
                                    valuesCmd = valuesCmd & ",@Amount"
                                End If
                                If oLinkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the line as given. This code
                                    ' does not derive it from the receipt's TxnID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oLinkedTxn.PARENT_IDKEY)
                                    insertCmd = insertCmd & ",PARENT_IDKEY"
                                    valuesCmd = valuesCmd & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is left out. The value is bound as a string, so MySQL converts
                                ' it to the column's type.
                                If oLinkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", oLinkedTxn.SeqNum.ToString)
                                    insertCmd = insertCmd & ",SeqNum"
                                    valuesCmd = valuesCmd & ",@SeqNum"
                                End If
                                ' Example with TxnID, TxnType, Amount, PARENT_IDKEY and SeqNum
                                ' present: "INSERT INTO linkedtxnret (
                                ' TxnID,TxnType,Amount,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@Amount,@PARENT_IDKEY,@SeqNum )".
                                updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = updateCmd
                            End With
                            ' Each line is sent as its own statement when it is built. Nothing
                            ' here batches the inserts.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        ' The empty name marks the end of this record's lines for listeners. It is
                        ' raised only when every line was inserted.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' updateCmd holds the last SQL text built, not necessarily the statement
                        ' that failed. For example, if the delete throws before a new insert is
                        ' built, the log shows the previous record's insert.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oItemReceipt.TxnID & ". " & updateCmd & " " & ex.Message, gMyName, False)
                        ' Each pass files its own error per failing record, so one record can
                        ' produce up to six NewError entries: the parent, the four child tables
                        ' and the items pass.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                Else
                    ' This delete sits outside any Try in this method, so an exception that
                    ' reaches it leaves the whole method. There is no gCancel check on this path,
                    ' so records with empty lists still have their rows deleted after cancellation
                    ' is requested, until the next record with lines reaches its check.
                    DeleteChildRecordFromDB("linkedtxnret", oItemReceipt.TxnID)
                End If
            Next

            ' The expense pass starts only after every record's linked transactions are done, so
            ' the work runs table by table across the batch rather than record by record.
            For Each oItemReceipt In _itemReceiptList
                If oItemReceipt.expenseLineRetList.Count > 0 Then
                    Try
                        'first delete all current child expenseLines from expenselineret table
                        If gCancel Then
                            ' Same per-record cancel check as the linked pass, placed before the
                            ' delete.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The same replace-not-merge rule as the linked pass applies: rows stored
                        ' for this TxnID are deleted first, then every line is inserted, with no
                        ' transaction around them.
                        DeleteChildRecordFromDB("expenselineret", oItemReceipt.TxnID)

                        RaiseEvent ChildTableEvent("ExpenseLineRet")
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                        Dim expenseLineCount As Long = 0

                        For Each expenseLine In oItemReceipt.expenseLineRetList

                            expenseLineCount = expenseLineCount + 1

                            ' Example: with an expense total of 5 across the batch and 3 lines in
                            ' this record, the events are (1,5), (2,5), (3,5).
                            RaiseEvent ChildRecordEvent(expenseLineCount, ExpenseLineRetCount)

                            insertCmd = ""
                            valuesCmd = ""
                            'add the expenseLine details to the db
                            updateCmd = "INSERT INTO expenselineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID is the only column added without a leading comma, so
                                ' the insert is well formed only when the line has a TxnLineID.
                                If expenseLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", expenseLine.TxnLineID)
                                    insertCmd = insertCmd & "TxnLineID"
                                    valuesCmd = valuesCmd & "@TxnLineID"
                                End If
                                If expenseLine.AccountRef_ListID <> "" Then
                                    ' Account and the other reference pairs are optional on lines.
                                    ' An empty value leaves the column out, so it takes its
                                    ' default rather than NULL.
                                    .Parameters.AddWithValue("@AccountRef_ListID", expenseLine.AccountRef_ListID)
                                    insertCmd = insertCmd & ",AccountRef_ListID"
                                    valuesCmd = valuesCmd & ",@AccountRef_ListID"
                                End If
                                If expenseLine.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", expenseLine.AccountRef_FullName)
                                    insertCmd = insertCmd & ",AccountRef_FullName"
                                    valuesCmd = valuesCmd & ",@AccountRef_FullName"
                                End If
                                If expenseLine.Amount <> "" Then
                                    ' Amount is parsed with Convert.ToDecimal under the current
                                    ' culture. A failure ends this record's expense lines and
                                    ' keeps those already inserted.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLine.Amount))
                                    insertCmd = insertCmd & ",Amount"
                                    valuesCmd = valuesCmd & ",@Amount"
                                End If
                                If expenseLine.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", expenseLine.Memo)
                                    insertCmd = insertCmd & ",Memo"
                                    valuesCmd = valuesCmd & ",@Memo"
                                End If
                                If expenseLine.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", expenseLine.CustomerRef_ListID)
                                    insertCmd = insertCmd & ",CustomerRef_ListID"
                                    valuesCmd = valuesCmd & ",@CustomerRef_ListID"
                                End If
                                If expenseLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", expenseLine.CustomerRef_FullName)
                                    insertCmd = insertCmd & ",CustomerRef_FullName"
                                    valuesCmd = valuesCmd & ",@CustomerRef_FullName"
                                End If
                                If expenseLine.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", expenseLine.ClassRef_ListID)
                                    insertCmd = insertCmd & ",ClassRef_ListID"
                                    valuesCmd = valuesCmd & ",@ClassRef_ListID"
                                End If
                                If expenseLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", expenseLine.ClassRef_FullName)
                                    insertCmd = insertCmd & ",ClassRef_FullName"
                                    valuesCmd = valuesCmd & ",@ClassRef_FullName"
                                End If
                                If expenseLine.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLine.SalesTaxCodeRef_ListID)
                                    insertCmd = insertCmd & ",SalesTaxCodeRef_ListID"
                                    valuesCmd = valuesCmd & ",@SalesTaxCodeRef_ListID"
                                End If
                                If expenseLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLine.SalesTaxCodeRef_FullName)
                                    insertCmd = insertCmd & ",SalesTaxCodeRef_FullName"
                                    valuesCmd = valuesCmd & ",@SalesTaxCodeRef_FullName"
                                End If
                                If expenseLine.BillableStatus <> "" Then
                                    ' BillableStatus is bound as raw text, and this code does not
                                    ' check its value.
                                    .Parameters.AddWithValue("@BillableStatus", expenseLine.BillableStatus)
                                    insertCmd = insertCmd & ",BillableStatus"
                                    valuesCmd = valuesCmd & ",@BillableStatus"
                                End If
                                If expenseLine.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLine.SalesRepRef_ListID)
                                    insertCmd = insertCmd & ",SalesRepRef_ListID"
                                    valuesCmd = valuesCmd & ",@SalesRepRef_ListID"
                                End If
                                If expenseLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLine.SalesRepRef_FullName)
                                    insertCmd = insertCmd & ",SalesRepRef_FullName"
                                    valuesCmd = valuesCmd & ",@SalesRepRef_FullName"
                                End If
                                ' Expense line custom fields follow the parent's rule: always
                                ' listed, and NULL when empty.
                                If expenseLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", expenseLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField1"
                                valuesCmd = valuesCmd & ",@CustomField1"

                                If expenseLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", expenseLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField2"
                                valuesCmd = valuesCmd & ",@CustomField2"

                                If expenseLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", expenseLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField3"
                                valuesCmd = valuesCmd & ",@CustomField3"

                                If expenseLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", expenseLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField4"
                                valuesCmd = valuesCmd & ",@CustomField4"

                                If expenseLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", expenseLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField5"
                                valuesCmd = valuesCmd & ",@CustomField5"

                                If expenseLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", expenseLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField6"
                                valuesCmd = valuesCmd & ",@CustomField6"

                                If expenseLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", expenseLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField7"
                                valuesCmd = valuesCmd & ",@CustomField7"

                                If expenseLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", expenseLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField8"
                                valuesCmd = valuesCmd & ",@CustomField8"

                                If expenseLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", expenseLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField9"
                                valuesCmd = valuesCmd & ",@CustomField9"

                                If expenseLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", expenseLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField10"
                                valuesCmd = valuesCmd & ",@CustomField10"

                                If expenseLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", expenseLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField11"
                                valuesCmd = valuesCmd & ",@CustomField11"

                                If expenseLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", expenseLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField12"
                                valuesCmd = valuesCmd & ",@CustomField12"

                                If expenseLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", expenseLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField13"
                                valuesCmd = valuesCmd & ",@CustomField13"

                                If expenseLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", expenseLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField14"
                                valuesCmd = valuesCmd & ",@CustomField14"

                                If expenseLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", expenseLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField15"
                                valuesCmd = valuesCmd & ",@CustomField15"

                                If expenseLine.PARENT_IDKEY <> "" Then
                                    ' Expense lines write PARENT_IDKEY, and this statement never
                                    ' lists a GroupPARENT_IDKEY column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", expenseLine.PARENT_IDKEY)
                                    insertCmd = insertCmd & ",PARENT_IDKEY"
                                    valuesCmd = valuesCmd & ",@PARENT_IDKEY"
                                End If
                                ' -1 again means no sequence number, and the value is bound as a
                                ' string.
                                If expenseLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", expenseLine.SeqNum.ToString)
                                    insertCmd = insertCmd & ",SeqNum"
                                    valuesCmd = valuesCmd & ",@SeqNum"
                                End If
                                ' The fifteen custom fields are always listed. Even a line with
                                ' only TxnLineID and a SeqNum of -1 yields an INSERT of sixteen
                                ' columns with sixteen placeholders.
                                updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = updateCmd
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oItemReceipt.TxnID & ". " & updateCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                Else
                    ' The same delete outside any Try is used, here for expenselineret when the
                    ' record has no expense lines.
                    DeleteChildRecordFromDB("expenselineret", oItemReceipt.TxnID)
                End If
            Next

            For Each oItemReceipt In _itemReceiptList
                ' Top-level item lines are written before any group lines. The nested inserts of
                ' the group pass therefore come after this pass's delete by TxnID and are not
                ' removed by it.
                If oItemReceipt.itemLineRetList.Count > 0 Then
                    Try
                        'first delete all current child itemLines from itemlineret table
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Top-level item lines are deleted by the receipt's TxnID. The item group
                        ' pass below deletes item lines again, keyed by each group line's
                        ' TxnLineID, before writing that group's nested lines.
                        DeleteChildRecordFromDB("itemlineret", oItemReceipt.TxnID)

                        RaiseEvent ChildTableEvent("ItemLineRet")
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                        Dim itemLineCount As Long = 0

                        ' Only top-level lines are read here. The item lists nested under group
                        ' lines are written in the group pass.
                        For Each itemLine In oItemReceipt.itemLineRetList

                            itemLineCount = itemLineCount + 1

                            ' Only top-level item lines count toward ItemLineRetCount, because the
                            ' first loop sums itemLineRetList alone. Nested group item lines are
                            ' never in that total.
                            RaiseEvent ChildRecordEvent(itemLineCount, ItemLineRetCount)

                            insertCmd = ""
                            valuesCmd = ""
                            'add the itemLine details to the db
                            updateCmd = "INSERT INTO itemlineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID must be non-empty for the same leading-comma reason as
                                ' the expense lines.
                                If itemLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemLine.TxnLineID)
                                    insertCmd = insertCmd & "TxnLineID"
                                    valuesCmd = valuesCmd & "@TxnLineID"
                                End If
                                If itemLine.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemLine.ItemRef_ListID)
                                    insertCmd = insertCmd & ",ItemRef_ListID"
                                    valuesCmd = valuesCmd & ",@ItemRef_ListID"
                                End If
                                If itemLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemLine.ItemRef_FullName)
                                    insertCmd = insertCmd & ",ItemRef_FullName"
                                    valuesCmd = valuesCmd & ",@ItemRef_FullName"
                                End If
                                If itemLine.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itemLine.SalesRepRef_ListID)
                                    insertCmd = insertCmd & ",SalesRepRef_ListID"
                                    valuesCmd = valuesCmd & ",@SalesRepRef_ListID"
                                End If
                                If itemLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itemLine.SalesRepRef_FullName)
                                    insertCmd = insertCmd & ",SalesRepRef_FullName"
                                    valuesCmd = valuesCmd & ",@SalesRepRef_FullName"
                                End If
                                ' Inventory site and site location references are optional text
                                ' pairs, left out when empty.
                                If itemLine.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", itemLine.InvSiteRef_ListID)
                                    insertCmd = insertCmd & ",InvSiteRef_ListID"
                                    valuesCmd = valuesCmd & ",@InvSiteRef_ListID"
                                End If
                                If itemLine.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", itemLine.InvSiteRef_FullName)
                                    insertCmd = insertCmd & ",InvSiteRef_FullName"
                                    valuesCmd = valuesCmd & ",@InvSiteRef_FullName"
                                End If
                                If itemLine.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID)
                                    insertCmd = insertCmd & ",InvSiteLocRef_ListID"
                                    valuesCmd = valuesCmd & ",@InvSiteLocRef_ListID"
                                End If
                                If itemLine.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName)
                                    insertCmd = insertCmd & ",InvSiteLocRef_FullName"
                                    valuesCmd = valuesCmd & ",@InvSiteLocRef_FullName"
                                End If
                                If itemLine.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", itemLine.SerialNumber)
                                    insertCmd = insertCmd & ",SerialNumber"
                                    valuesCmd = valuesCmd & ",@SerialNumber"
                                End If
                                If itemLine.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", itemLine.LotNumber)
                                    insertCmd = insertCmd & ",LotNumber"
                                    valuesCmd = valuesCmd & ",@LotNumber"
                                End If
                                ' The source property is Desc, but the column and parameter are
                                ' named Description.
                                If itemLine.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", itemLine.Desc)
                                    insertCmd = insertCmd & ",Description"
                                    valuesCmd = valuesCmd & ",@Description"
                                End If
                                If itemLine.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are parsed with the current
                                    ' culture. A value that fails to parse ends this record's item
                                    ' lines, keeping those inserted so far.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLine.Quantity))
                                    insertCmd = insertCmd & ",Quantity"
                                    valuesCmd = valuesCmd & ",@Quantity"
                                End If
                                If itemLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text, and this code does not use
                                    ' it to adjust Quantity.
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemLine.UnitOfMeasure)
                                    insertCmd = insertCmd & ",UnitOfMeasure"
                                    valuesCmd = valuesCmd & ",@UnitOfMeasure"
                                End If
                                If itemLine.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLine.Cost))
                                    insertCmd = insertCmd & ",Cost"
                                    valuesCmd = valuesCmd & ",@Cost"
                                End If
                                If itemLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLine.Amount))
                                    insertCmd = insertCmd & ",Amount"
                                    valuesCmd = valuesCmd & ",@Amount"
                                End If
                                ' Customer and class references on a line are optional pairs,
                                ' written only when present.
                                If itemLine.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itemLine.CustomerRef_ListID)
                                    insertCmd = insertCmd & ",CustomerRef_ListID"
                                    valuesCmd = valuesCmd & ",@CustomerRef_ListID"
                                End If
                                If itemLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itemLine.CustomerRef_FullName)
                                    insertCmd = insertCmd & ",CustomerRef_FullName"
                                    valuesCmd = valuesCmd & ",@CustomerRef_FullName"
                                End If
                                If itemLine.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", itemLine.ClassRef_ListID)
                                    insertCmd = insertCmd & ",ClassRef_ListID"
                                    valuesCmd = valuesCmd & ",@ClassRef_ListID"
                                End If
                                If itemLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itemLine.ClassRef_FullName)
                                    insertCmd = insertCmd & ",ClassRef_FullName"
                                    valuesCmd = valuesCmd & ",@ClassRef_FullName"
                                End If
                                If itemLine.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID)
                                    insertCmd = insertCmd & ",SalesTaxCodeRef_ListID"
                                    valuesCmd = valuesCmd & ",@SalesTaxCodeRef_ListID"
                                End If
                                If itemLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName)
                                    insertCmd = insertCmd & ",SalesTaxCodeRef_FullName"
                                    valuesCmd = valuesCmd & ",@SalesTaxCodeRef_FullName"
                                End If
                                If itemLine.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", itemLine.BillableStatus)
                                    insertCmd = insertCmd & ",BillableStatus"
                                    valuesCmd = valuesCmd & ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as given on the line.
                                ' Nothing here checks them against the linkedtxnret rows written
                                ' earlier.
                                If itemLine.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", itemLine.LinkedTxnID)
                                    insertCmd = insertCmd & ",LinkedTxnID"
                                    valuesCmd = valuesCmd & ",@LinkedTxnID"
                                End If
                                If itemLine.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", itemLine.LinkedTxnLineID)
                                    insertCmd = insertCmd & ",LinkedTxnLineID"
                                    valuesCmd = valuesCmd & ",@LinkedTxnLineID"
                                End If
                                ' Item line custom fields are always listed, as NULL when empty,
                                ' like the parent's.
                                If itemLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itemLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField1"
                                valuesCmd = valuesCmd & ",@CustomField1"

                                If itemLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField2"
                                valuesCmd = valuesCmd & ",@CustomField2"

                                If itemLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField3"
                                valuesCmd = valuesCmd & ",@CustomField3"

                                If itemLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField4"
                                valuesCmd = valuesCmd & ",@CustomField4"

                                If itemLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField5"
                                valuesCmd = valuesCmd & ",@CustomField5"

                                If itemLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField6"
                                valuesCmd = valuesCmd & ",@CustomField6"

                                If itemLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField7"
                                valuesCmd = valuesCmd & ",@CustomField7"

                                If itemLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField8"
                                valuesCmd = valuesCmd & ",@CustomField8"

                                If itemLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField9"
                                valuesCmd = valuesCmd & ",@CustomField9"

                                If itemLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField10"
                                valuesCmd = valuesCmd & ",@CustomField10"

                                If itemLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField11"
                                valuesCmd = valuesCmd & ",@CustomField11"

                                If itemLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField12"
                                valuesCmd = valuesCmd & ",@CustomField12"

                                If itemLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField13"
                                valuesCmd = valuesCmd & ",@CustomField13"

                                If itemLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField14"
                                valuesCmd = valuesCmd & ",@CustomField14"

                                If itemLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField15"
                                valuesCmd = valuesCmd & ",@CustomField15"

                                ' Top-level item lines carry PARENT_IDKEY and also
                                ' GroupPARENT_IDKEY when it is set.
                                If itemLine.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemLine.PARENT_IDKEY)
                                    insertCmd = insertCmd & ",PARENT_IDKEY"
                                    valuesCmd = valuesCmd & ",@PARENT_IDKEY"
                                End If
                                If itemLine.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY)
                                    insertCmd = insertCmd & ",GroupPARENT_IDKEY"
                                    valuesCmd = valuesCmd & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 means no sequence number. Any other value, including 0, is
                                ' written as its text.
                                If itemLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemLine.SeqNum.ToString)
                                    insertCmd = insertCmd & ",SeqNum"
                                    valuesCmd = valuesCmd & ",@SeqNum"
                                End If
                                ' Example with only TxnLineID and PARENT_IDKEY present and SeqNum
                                ' -1: the columns are TxnLineID, CustomField1 to CustomField15 and
                                ' PARENT_IDKEY, seventeen in all, with placeholders in the same
                                ' order.
                                updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = updateCmd
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oItemReceipt.TxnID & ". " & updateCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                Else
                    ' This delete is also outside any Try and is keyed by the receipt's TxnID. It
                    ' runs when the record has no top-level item lines.
                    DeleteChildRecordFromDB("itemlineret", oItemReceipt.TxnID)
                End If
            Next


            ' Item group lines are written after all top-level item lines. Each group line's own
            ' item lines are deleted and written right after that group row is inserted.
            For Each oItemReceipt In _itemReceiptList
                ' The Else branch below deletes only from itemgrouplineret. For such records, no
                ' itemlineret delete keyed by a group line ID is made here.
                If oItemReceipt.itemGroupLineRetList.Count > 0 Then
                    Try
                        'first delete all current child itemGroupLines from itemgrouplineret table
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Group rows are deleted by the receipt's TxnID. Their nested item lines
                        ' are deleted separately, per group line.
                        DeleteChildRecordFromDB("itemgrouplineret", oItemReceipt.TxnID)

                        RaiseEvent ChildTableEvent("ItemGroupLine")
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                        Dim itemGroupLineCount As Long = 0

                        ' Each group line is finished completely, first its group row and then its
                        ' nested item lines, before the next group line starts.
                        For Each itemGroupLine In oItemReceipt.itemGroupLineRetList

                            itemGroupLineCount = itemGroupLineCount + 1

                            ' Only group rows report progress. The nested item lines written below
                            ' raise no ChildRecordEvent.
                            RaiseEvent ChildRecordEvent(itemGroupLineCount, ItemGroupLineRetCount)

                            insertCmd = ""
                            valuesCmd = ""
                            'add the itemGroupLine details to the db
                            updateCmd = "INSERT INTO itemgrouplineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID is again the only column without a leading comma and
                                ' must be non-empty.
                                If itemGroupLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itemGroupLine.TxnLineID)
                                    insertCmd = insertCmd & "TxnLineID"
                                    valuesCmd = valuesCmd & "@TxnLineID"
                                End If
                                If itemGroupLine.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLine.ItemRef_ListID)
                                    insertCmd = insertCmd & ",ItemRef_ListID"
                                    valuesCmd = valuesCmd & ",@ItemRef_ListID"
                                End If
                                If itemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLine.ItemRef_FullName)
                                    insertCmd = insertCmd & ",ItemRef_FullName"
                                    valuesCmd = valuesCmd & ",@ItemRef_FullName"
                                End If
                                ' ItemGroupRef and ItemRef are independent optional pairs. Each is
                                ' written only when its text is present.
                                If itemGroupLine.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLine.ItemGroupRef_ListID)
                                    insertCmd = insertCmd & ",ItemGroupRef_ListID"
                                    valuesCmd = valuesCmd & ",@ItemGroupRef_ListID"
                                End If
                                If itemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLine.ItemGroupRef_FullName)
                                    insertCmd = insertCmd & ",ItemGroupRef_FullName"
                                    valuesCmd = valuesCmd & ",@ItemGroupRef_FullName"
                                End If
                                If itemGroupLine.Desc <> "" Then
                                    ' As with item lines, Desc is stored in the Description
                                    ' column.
                                    .Parameters.AddWithValue("@Description", itemGroupLine.Desc)
                                    insertCmd = insertCmd & ",Description"
                                    valuesCmd = valuesCmd & ",@Description"
                                End If
                                ' Quantity and TotalAmount are parsed with the current culture. A
                                ' failure skips the rest of this record's group lines.
                                If itemGroupLine.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLine.Quantity))
                                    insertCmd = insertCmd & ",Quantity"
                                    valuesCmd = valuesCmd & ",@Quantity"
                                End If
                                If itemGroupLine.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLine.UnitOfMeasure)
                                    insertCmd = insertCmd & ",UnitOfMeasure"
                                    valuesCmd = valuesCmd & ",@UnitOfMeasure"
                                End If
                                If itemGroupLine.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLine.TotalAmount))
                                    insertCmd = insertCmd & ",TotalAmount"
                                    valuesCmd = valuesCmd & ",@TotalAmount"
                                End If
                                ' Group line custom fields follow the same rule: always listed,
                                ' and NULL when empty.
                                If itemGroupLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itemGroupLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField1"
                                valuesCmd = valuesCmd & ",@CustomField1"

                                If itemGroupLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemGroupLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField2"
                                valuesCmd = valuesCmd & ",@CustomField2"

                                If itemGroupLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemGroupLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField3"
                                valuesCmd = valuesCmd & ",@CustomField3"

                                If itemGroupLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemGroupLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField4"
                                valuesCmd = valuesCmd & ",@CustomField4"

                                If itemGroupLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemGroupLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField5"
                                valuesCmd = valuesCmd & ",@CustomField5"

                                If itemGroupLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemGroupLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField6"
                                valuesCmd = valuesCmd & ",@CustomField6"

                                If itemGroupLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemGroupLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField7"
                                valuesCmd = valuesCmd & ",@CustomField7"

                                If itemGroupLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemGroupLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField8"
                                valuesCmd = valuesCmd & ",@CustomField8"

                                If itemGroupLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemGroupLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField9"
                                valuesCmd = valuesCmd & ",@CustomField9"

                                If itemGroupLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemGroupLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField10"
                                valuesCmd = valuesCmd & ",@CustomField10"

                                If itemGroupLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemGroupLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField11"
                                valuesCmd = valuesCmd & ",@CustomField11"

                                If itemGroupLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemGroupLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField12"
                                valuesCmd = valuesCmd & ",@CustomField12"

                                If itemGroupLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemGroupLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField13"
                                valuesCmd = valuesCmd & ",@CustomField13"

                                If itemGroupLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemGroupLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField14"
                                valuesCmd = valuesCmd & ",@CustomField14"

                                If itemGroupLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemGroupLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                insertCmd = insertCmd & ",CustomField15"
                                valuesCmd = valuesCmd & ",@CustomField15"

                                If itemGroupLine.PARENT_IDKEY <> "" Then
                                    ' Group rows carry PARENT_IDKEY. Their nested item lines below
                                    ' carry GroupPARENT_IDKEY instead.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLine.PARENT_IDKEY)
                                    insertCmd = insertCmd & ",PARENT_IDKEY"
                                    valuesCmd = valuesCmd & ",@PARENT_IDKEY"
                                End If
                                If itemGroupLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itemGroupLine.SeqNum.ToString)
                                    insertCmd = insertCmd & ",SeqNum"
                                    valuesCmd = valuesCmd & ",@SeqNum"
                                End If
                                ' Example with only TxnLineID and Quantity present and SeqNum -1:
                                ' the columns are TxnLineID, Quantity and CustomField1 to
                                ' CustomField15, seventeen in all.
                                updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = updateCmd
                            End With
                            ' The group row is inserted before its nested item lines are deleted
                            ' and written. If this insert throws, the Catch skips the remaining
                            ' group lines of the record together with their item lines.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                            'first delete all current child itemLines from itemlineret table
                            DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)

                            ' The delete just above is keyed by the group line's TxnLineID, not by
                            ' the receipt's TxnID. It runs once per group line, even when that
                            ' group line has no item lines. The nested item lines check no
                            ' cancellation and raise no ChildRecordEvent. A throw in any of them
                            ' ends the rest of this record's group lines through the Catch.
                            For Each itemLine In itemGroupLine.itemLineRetList

                                ' The buffers are reset for each nested line, after being used for
                                ' the group row's INSERT.
                                insertCmd = ""
                                valuesCmd = ""
                                'add the itemLine details to the db
                                updateCmd = "INSERT INTO itemlineret ( "
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()
                                    ' Nested item lines also need a TxnLineID, for the same
                                    ' leading-comma reason.
                                    If itemLine.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itemLine.TxnLineID)
                                        insertCmd = insertCmd & "TxnLineID"
                                        valuesCmd = valuesCmd & "@TxnLineID"
                                    End If
                                    If itemLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLine.ItemRef_ListID)
                                        insertCmd = insertCmd & ",ItemRef_ListID"
                                        valuesCmd = valuesCmd & ",@ItemRef_ListID"
                                    End If
                                    If itemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLine.ItemRef_FullName)
                                        insertCmd = insertCmd & ",ItemRef_FullName"
                                        valuesCmd = valuesCmd & ",@ItemRef_FullName"
                                    End If
                                    If itemLine.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLine.SalesRepRef_ListID)
                                        insertCmd = insertCmd & ",SalesRepRef_ListID"
                                        valuesCmd = valuesCmd & ",@SalesRepRef_ListID"
                                    End If
                                    If itemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLine.SalesRepRef_FullName)
                                        insertCmd = insertCmd & ",SalesRepRef_FullName"
                                        valuesCmd = valuesCmd & ",@SalesRepRef_FullName"
                                    End If
                                    If itemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLine.InvSiteRef_ListID)
                                        insertCmd = insertCmd & ",InvSiteRef_ListID"
                                        valuesCmd = valuesCmd & ",@InvSiteRef_ListID"
                                    End If
                                    If itemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLine.InvSiteRef_FullName)
                                        insertCmd = insertCmd & ",InvSiteRef_FullName"
                                        valuesCmd = valuesCmd & ",@InvSiteRef_FullName"
                                    End If
                                    If itemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID)
                                        insertCmd = insertCmd & ",InvSiteLocRef_ListID"
                                        valuesCmd = valuesCmd & ",@InvSiteLocRef_ListID"
                                    End If
                                    If itemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName)
                                        insertCmd = insertCmd & ",InvSiteLocRef_FullName"
                                        valuesCmd = valuesCmd & ",@InvSiteLocRef_FullName"
                                    End If
                                    If itemLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLine.SerialNumber)
                                        insertCmd = insertCmd & ",SerialNumber"
                                        valuesCmd = valuesCmd & ",@SerialNumber"
                                    End If
                                    If itemLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLine.LotNumber)
                                        insertCmd = insertCmd & ",LotNumber"
                                        valuesCmd = valuesCmd & ",@LotNumber"
                                    End If
                                    If itemLine.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", itemLine.Desc)
                                        insertCmd = insertCmd & ",Description"
                                        valuesCmd = valuesCmd & ",@Description"
                                    End If
                                    ' Nested quantities, costs and amounts use the same
                                    ' culture-dependent Convert.ToDecimal as top-level lines.
                                    If itemLine.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLine.Quantity))
                                        insertCmd = insertCmd & ",Quantity"
                                        valuesCmd = valuesCmd & ",@Quantity"
                                    End If
                                    If itemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLine.UnitOfMeasure)
                                        insertCmd = insertCmd & ",UnitOfMeasure"
                                        valuesCmd = valuesCmd & ",@UnitOfMeasure"
                                    End If
                                    If itemLine.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLine.Cost))
                                        insertCmd = insertCmd & ",Cost"
                                        valuesCmd = valuesCmd & ",@Cost"
                                    End If
                                    If itemLine.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLine.Amount))
                                        insertCmd = insertCmd & ",Amount"
                                        valuesCmd = valuesCmd & ",@Amount"
                                    End If
                                    If itemLine.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLine.CustomerRef_ListID)
                                        insertCmd = insertCmd & ",CustomerRef_ListID"
                                        valuesCmd = valuesCmd & ",@CustomerRef_ListID"
                                    End If
                                    If itemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLine.CustomerRef_FullName)
                                        insertCmd = insertCmd & ",CustomerRef_FullName"
                                        valuesCmd = valuesCmd & ",@CustomerRef_FullName"
                                    End If
                                    If itemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLine.ClassRef_ListID)
                                        insertCmd = insertCmd & ",ClassRef_ListID"
                                        valuesCmd = valuesCmd & ",@ClassRef_ListID"
                                    End If
                                    If itemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLine.ClassRef_FullName)
                                        insertCmd = insertCmd & ",ClassRef_FullName"
                                        valuesCmd = valuesCmd & ",@ClassRef_FullName"
                                    End If
                                    If itemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID)
                                        insertCmd = insertCmd & ",SalesTaxCodeRef_ListID"
                                        valuesCmd = valuesCmd & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If itemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName)
                                        insertCmd = insertCmd & ",SalesTaxCodeRef_FullName"
                                        valuesCmd = valuesCmd & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If itemLine.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLine.BillableStatus)
                                        insertCmd = insertCmd & ",BillableStatus"
                                        valuesCmd = valuesCmd & ",@BillableStatus"
                                    End If
                                    If itemLine.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLine.LinkedTxnID)
                                        insertCmd = insertCmd & ",LinkedTxnID"
                                        valuesCmd = valuesCmd & ",@LinkedTxnID"
                                    End If
                                    If itemLine.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLine.LinkedTxnLineID)
                                        insertCmd = insertCmd & ",LinkedTxnLineID"
                                        valuesCmd = valuesCmd & ",@LinkedTxnLineID"
                                    End If
                                    If itemLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemLine.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField1"
                                    valuesCmd = valuesCmd & ",@CustomField1"

                                    If itemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLine.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField2"
                                    valuesCmd = valuesCmd & ",@CustomField2"

                                    If itemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLine.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField3"
                                    valuesCmd = valuesCmd & ",@CustomField3"

                                    If itemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLine.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField4"
                                    valuesCmd = valuesCmd & ",@CustomField4"

                                    If itemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLine.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField5"
                                    valuesCmd = valuesCmd & ",@CustomField5"

                                    If itemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLine.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField6"
                                    valuesCmd = valuesCmd & ",@CustomField6"

                                    If itemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemLine.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField7"
                                    valuesCmd = valuesCmd & ",@CustomField7"

                                    If itemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLine.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField8"
                                    valuesCmd = valuesCmd & ",@CustomField8"

                                    If itemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLine.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField9"
                                    valuesCmd = valuesCmd & ",@CustomField9"

                                    If itemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLine.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField10"
                                    valuesCmd = valuesCmd & ",@CustomField10"

                                    If itemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLine.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField11"
                                    valuesCmd = valuesCmd & ",@CustomField11"

                                    If itemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLine.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField12"
                                    valuesCmd = valuesCmd & ",@CustomField12"

                                    If itemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLine.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField13"
                                    valuesCmd = valuesCmd & ",@CustomField13"

                                    If itemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLine.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField14"
                                    valuesCmd = valuesCmd & ",@CustomField14"

                                    If itemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemLine.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    insertCmd = insertCmd & ",CustomField15"
                                    valuesCmd = valuesCmd & ",@CustomField15"

                                    ' Unlike the top-level item lines, nested item lines write
                                    ' GroupPARENT_IDKEY but never PARENT_IDKEY, so for them that
                                    ' column takes its default.
                                    If itemLine.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY)
                                        insertCmd = insertCmd & ",GroupPARENT_IDKEY"
                                        valuesCmd = valuesCmd & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' SeqNum follows the -1 rule here as well and is bound as
                                    ' text.
                                    If itemLine.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", itemLine.SeqNum.ToString)
                                        insertCmd = insertCmd & ",SeqNum"
                                        valuesCmd = valuesCmd & ",@SeqNum"
                                    End If
                                    ' Example of a nested line with only TxnLineID,
                                    ' ItemRef_ListID, GroupPARENT_IDKEY and SeqNum present:
                                    ' "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,CustomField1,...,CustomField15,GroupPARENT_IDKEY,SeqNum
                                    ' ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@CustomField1,...,@CustomField15,@GroupPARENT_IDKEY,@SeqNum
                                    ' )".
                                    updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = updateCmd
                                End With
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()

                            Next
                        Next

                        ' This event is raised once per record, only after every group line and
                        ' all its nested lines have succeeded.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oItemReceipt.TxnID & ". " & updateCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                Else
                    ' The same delete outside any Try is used for itemgrouplineret when the record
                    ' has no group lines.
                    DeleteChildRecordFromDB("itemgrouplineret", oItemReceipt.TxnID)
                End If
            Next
        End If

        'Create the List table for the list users use
        For Each oItemReceipt In _itemReceiptList
            ' The items entries are written for every record. They do not depend on whether its
            ' parent row or its children were written, nor on gSupportSubTablesPopulate.
            Try
                ' StatusEvent is raised before the cancel check, so the last status of a cancelled
                ' run can read Item even though nothing was written for this record.
                RaiseEvent StatusEvent("Sending to database: Item")
                ' The cancel check comes before the delete, so cancelling never leaves a record's
                ' items entry deleted without its replacement.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Leaving here keeps the items entries of earlier records and leaves those of
                    ' later records untouched.
                    Exit Sub
                End If
                'clear old list
                DeleteListRecordFromDB("items", oItemReceipt.TxnID, False)

                ' If the insert below throws, the delete just above stays in effect, and the
                ' record is left with no entry in items until a later run writes one.
                insertCmd = ""
                ' The buffers are cleared for each record. ListID, TableName and ExternalGUID are
                ' the only columns this INSERT can hold.
                valuesCmd = ""
                'add the itemReceipt TxnID as ListID and its ExternalGUID to the table
                updateCmd = "INSERT INTO items ( "
                ' The receipt's TxnID goes into the ListID column. ListID is the only column added
                ' without a leading comma, and TableName is always added after it, so the
                ' statement is well formed only when TxnID is non-empty. Example with an
                ' ExternalGUID present: "INSERT INTO items ( ListID,TableName,ExternalGUID )
                ' VALUES ( @ListID,@TableName,@ExternalGUID )".
                commandMySQL = New MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If oItemReceipt.TxnID <> "" Then
                        ' The receipt's TxnID is bound under the name @ListID, and this statement
                        ' has no TxnID column.
                        .Parameters.AddWithValue("@ListID", oItemReceipt.TxnID)
                        insertCmd = insertCmd & "ListID"
                        valuesCmd = valuesCmd & "@ListID"
                    End If
                    ' TableName is bound on every insert from TableNameDB, whatever else is
                    ' present.
                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    insertCmd = insertCmd & ",TableName"
                    valuesCmd = valuesCmd & ",@TableName"
                    If oItemReceipt.ExternalGUID <> "" Then
                        ' ExternalGUID is the same value written to itemreceipt in the first loop.
                        ' When it is absent, the items INSERT has no ExternalGUID column.
                        .Parameters.AddWithValue("@ExternalGUID", oItemReceipt.ExternalGUID)
                        insertCmd = insertCmd & ",ExternalGUID"
                        valuesCmd = valuesCmd & ",@ExternalGUID"
                    End If
                    updateCmd = updateCmd & insertCmd & " ) VALUES ( " & valuesCmd & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = updateCmd
                End With
                ' Each record costs one delete and one insert, and the affected row count is not
                ' checked.
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()

            Catch ex As Exception
                ' The failing record keeps no items entry if the delete succeeded and the insert
                ' threw.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oItemReceipt.TxnID & ". " & updateCmd & " " & ex.Message, gMyName, False)
                ' As in every pass, the error is filed under TableNameQB with only the exception
                ' message. The TxnID appears only in the log entry above.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

    End Sub


#End Region

End Class
