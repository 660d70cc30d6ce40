Partial Public Class SalesReceipts
    ''' <summary>
    ''' Writes each receipt header to salesreceipt. When gSupportSubTablesPopulate is set, it then
    ''' rebuilds the rows in salesreceiptlineret and salesreceiptlinegroupret. The three passes run
    ''' in that order over the whole list: every header first, then every receipt's plain lines,
    ''' then every receipt's groups with the lines inside them. A failure inside one receipt is
    ''' logged and reported through NewError, and the loop carries on with the next receipt. Every
    ''' statement runs on oConnSQL through the shared commandSQL field, one statement per command.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' These strings live outside the loops so that each Catch block can log the statement text
        ' that was being built when a receipt failed.
        Dim sql = ""
        ' Reset to an empty string at the start of every insert in all three passes, so no column
        ' name from one statement carries into the next. The update branch never reads it. Because
        ' it is declared outside the loops, it still holds the last insert's column list when the
        ' method ends.
        Dim sqlWhere As String = ""
        ' Paired with sqlWhere and reset at the same points. It is read only when the closing text
        ' is appended, so every placeholder for a statement must already be added by then. A
        ' placeholder appended after that point would not reach the server.
        Dim sqlValue As String = ""
        ' Holds the full text of whichever statement is being built. It is assigned to CommandText
        ' just before the command runs. The update, the header insert and every child insert each
        ' start it again with their own prefix, so it never mixes text from two statements.
        Dim sqlTemp As String = ""
        ' Typed as Object because ExecuteScalar returns Object. COUNT(*) produces an int on SQL
        ' Server, so after any lookup cnt holds a boxed Integer, and the starting value is a boxed
        ' Integer as well.
        Dim cnt As Object = 0
        ' Running totals for the progress events in the child passes. They are filled in the
        ' header pass and passed as the second argument of ChildRecordEvent.
        Dim cntRows As Long = 0
        ' Example: two receipts are written, the first with 2 groups and the second with 1. This
        ' ends at 3, and that 3 goes with every progress event in the group pass. A receipt whose
        ' header write failed adds nothing, so the total can be lower than the number of groups
        ' actually inserted later.
        Dim cntRowsGroup As Long = 0

        ' rec takes its type from the list by inference, so every property read below is a
        ' SalesReceipt member. Receipts are visited in list order, and both child passes later
        ' walk the same list in the same order. An empty list writes nothing here, and both child
        ' passes then do nothing either.
        For Each rec In _salesReceiptList
            ' One Try per receipt keeps any failure inside this iteration, whether a field fails
            ' to parse or the server rejects the statement, so the next receipt is still
            ' attempted. Nothing written for earlier receipts is rolled back.
            Try
                ' Checked once per receipt, before its statement is built. Leaving here also skips
                ' both child passes, so no line or group rows are rebuilt in this run, even for
                ' receipts whose header was already written.
                If gCancel Then
                    ' Listeners hear about the cancel before the method returns. No RecordEvent is
                    ' raised for the receipt that was about to be written, so the last progress
                    ' value seen is the previous receipt's.
                    RaiseEvent CancelEvent()
                    ' Leaving from inside the Try does not pass through the Catch, so a cancel is
                    ' never logged or recorded as an error.
                    Exit Sub
                End If

                ' Cleared for every receipt so that a failure in the count query logs an empty
                ' statement. Otherwise it would log the text left over from the previous receipt.
                sqlTemp = ""
                ' Raised once per receipt, with the same text each time.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")

                ' The lookup runs when any one of the three flags holds. When none holds, no query
                ' is sent and the record goes to the insert branch, unless an earlier pass of this
                ' loop left a positive count in cnt.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The TxnID is passed as a parameter, so its text never becomes part of the
                    ' statement. Only the number of matching rows comes back, and no stored column
                    ' is read or compared with the incoming record.
                    sql = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = @TxnID"
                    ' The count command is placed in the shared commandSQL field. The update or
                    ' insert branch then replaces that field with a new command for the write.
                    commandSQL = New SqlClient.SqlCommand(sql, oConnSQL)
                    ' The If operator substitutes "" when TxnID is Nothing, so the lookup
                    ' parameter always carries a string value.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(rec.TxnID, ""))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number
                    ' here and never Nothing. If several rows already share this TxnID, the count
                    ' is above 1 and the record still takes the update path.
                    cnt = commandSQL.ExecuteScalar
                End If

                ' cnt is declared once above the loop and is only assigned by the count query.
                ' When that query is skipped, this test sees the value left by the last query that
                ' ran, or the initial 0 if none has run. Because cnt is an Object, the comparison
                ' with 0 is resolved at run time on the boxed count, which needs Option Strict
                ' Off.
                If cnt > 0 Then
                    'PerformUpdate
                    sqlTemp = "UPDATE salesreceipt Set "
                    ' A new command is created here, so the @TxnID parameter added for the count
                    ' query is not on this command. The WHERE clause adds its own.
                    commandSQL = New SqlClient.SqlCommand
                    ' Every Parameters, Connection and CommandText call inside this block applies
                    ' to the command created on the line above, not to the count command it
                    ' replaced.
                    With commandSQL
                        ' A new SqlCommand starts with an empty Parameters collection, so this
                        ' Clear removes nothing. The parameters added below are the only ones the
                        ' UPDATE sends.
                        .Parameters.Clear()

                        ' Date, number and flag fields follow one rule in the update. They are
                        ' written only when the source text is non-empty. When it is empty, the
                        ' clause is left out entirely and the column keeps whatever it already
                        ' held.
                        If rec.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the same text
                            ' can be read with a different day and month order on another machine.
                            ' Text that cannot be parsed throws, and the receipt is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
                            ' This is the only SET clause written without a leading comma. Every
                            ' clause appended after it starts with one, so it has to be the first
                            ' clause in the statement and must stay ahead of the others if the
                            ' order is changed.
                            sqlTemp &= "TimeCreated=@TimeCreated"
                        End If

                        ' The value is parsed before its clause is appended. An unparsable time
                        ' therefore throws while sqlTemp still lacks this clause, and the logged
                        ' statement ends at the last clause that was added.
                        If rec.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
                            ' When TimeCreated is empty, this clause comes first and the text
                            ' reads "UPDATE salesreceipt Set ,TimeModified=@TimeModified". The
                            ' Replace after the last clause removes that stray comma.
                            sqlTemp &= ",TimeModified=@TimeModified"
                        End If

                        If rec.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", rec.EditSequence)
                            ' EditSequence is stored as the raw text without parsing, so any
                            ' non-empty string is accepted and written unchanged.
                            sqlTemp &= ",EditSequence=@EditSequence"
                        End If

                        If rec.TxnNumber <> "" Then
                            ' Int32.Parse accepts an optional sign and surrounding spaces, so " 42
                            ' " gives 42. "4.0" throws FormatException, and anything past
                            ' 2147483647 throws OverflowException. Either exception ends this
                            ' receipt in the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(rec.TxnNumber))
                            sqlTemp &= ",TxnNumber=@TxnNumber"
                        End If

                        ' This field and the other text columns handled the same way follow the
                        ' opposite rule. An empty value is sent as DBNull and the clause is always
                        ' added, so an update clears a column that the source left empty instead
                        ' of keeping the stored text.
                        If rec.CustomerRef_ListID <> "" Then
                            ' The ListID string is sent as given, without trimming, so any
                            ' surrounding spaces in the source are stored too.
                            .Parameters.AddWithValue("@CustomerRef_ListID", rec.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which SqlClient sends as SQL NULL.
                            ' If the column does not allow NULL, the server rejects the whole
                            ' UPDATE and the receipt goes to the Catch.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' Appended outside the If, so this clause is in every UPDATE. The SET list
                        ' therefore can never be empty, even when every conditional field above is
                        ' blank. After the comma fix, this is the clause it starts with whenever
                        ' TimeCreated, TimeModified, EditSequence and TxnNumber are all empty.
                        sqlTemp &= ",CustomerRef_ListID=@CustomerRef_ListID"

                        If rec.CustomerRef_FullName <> "" Then
                            ' The ListID and the FullName are tested separately. An update can
                            ' therefore store a ListID beside a NULL FullName, or the reverse,
                            ' when the source fills only one of them.
                            .Parameters.AddWithValue("@CustomerRef_FullName", rec.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomerRef_FullName=@CustomerRef_FullName"

                        If rec.ClassRef_ListID <> "" Then
                            ' Class references follow the clear-to-NULL rule on their own, so a
                            ' blank class in the source removes a class stored by an earlier run.
                            .Parameters.AddWithValue("@ClassRef_ListID", rec.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",ClassRef_ListID=@ClassRef_ListID"

                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", rec.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",ClassRef_FullName=@ClassRef_FullName"

                        If rec.TemplateRef_ListID <> "" Then
                            ' Template ListID and FullName are cleared independently, the same way
                            ' as the customer and class pairs above.
                            .Parameters.AddWithValue("@TemplateRef_ListID", rec.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",TemplateRef_ListID=@TemplateRef_ListID"

                        If rec.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", rec.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' The transaction date is skipped when empty, so an update keeps the
                        ' stored date instead of clearing it.
                        If rec.TxnDate <> "" Then
                            ' A date with no time part parses to midnight, so the DateTime sent
                            ' for TxnDate carries time 00:00:00.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(rec.TxnDate))
                            sqlTemp &= ",TxnDate=@TxnDate"
                        End If

                        If rec.RefNumber <> "" Then
                            ' RefNumber is stored as text, so "00123" keeps its leading zeros.
                            ' TxnNumber, by contrast, is parsed to an integer.
                            .Parameters.AddWithValue("@RefNumber", rec.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sqlTemp &= ",RefNumber=@RefNumber"

                        If rec.BillAddress_Addr1 <> "" Then
                            ' The ten billing parts, Addr1 to Addr5, City, State, PostalCode,
                            ' Country and Note, are each always in the SET list. An empty part
                            ' becomes NULL, so an update replaces the whole stored billing block
                            ' with what the source holds.
                            .Parameters.AddWithValue("@BillAddress_Addr1", rec.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Addr1=@BillAddress_Addr1"

                        If rec.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", rec.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Addr2=@BillAddress_Addr2"

                        If rec.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", rec.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Addr3=@BillAddress_Addr3"

                        If rec.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", rec.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Addr4=@BillAddress_Addr4"

                        If rec.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", rec.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Addr5=@BillAddress_Addr5"

                        If rec.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", rec.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_City=@BillAddress_City"

                        If rec.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", rec.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_State=@BillAddress_State"

                        If rec.BillAddress_PostalCode <> "" Then
                            ' Postal codes are kept as text, so leading zeros and letters survive
                            ' unchanged.
                            .Parameters.AddWithValue("@BillAddress_PostalCode", rec.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        If rec.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", rec.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Country=@BillAddress_Country"

                        If rec.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", rec.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sqlTemp &= ",BillAddress_Note=@BillAddress_Note"

                        If rec.ShipAddress_Addr1 <> "" Then
                            ' The ten shipping parts repeat the billing pattern in the same order:
                            ' each clause is always present, and an empty part becomes NULL.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", rec.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If rec.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", rec.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If rec.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", rec.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If rec.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", rec.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If rec.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", rec.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If rec.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", rec.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_City=@ShipAddress_City"

                        If rec.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", rec.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_State=@ShipAddress_State"

                        If rec.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", rec.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If rec.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", rec.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Country=@ShipAddress_Country"

                        If rec.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", rec.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipAddress_Note=@ShipAddress_Note"

                        If rec.IsPending <> "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false", in any
                            ' letter case and with surrounding spaces. "1", "0" or "yes" throw
                            ' FormatException and send the receipt to the Catch.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(rec.IsPending))
                            sqlTemp &= ",IsPending=@IsPending"
                        End If

                        If rec.CheckNumber <> "" Then
                            ' CheckNumber stays text, like RefNumber. Nothing here checks that it
                            ' contains only digits.
                            .Parameters.AddWithValue("@CheckNumber", rec.CheckNumber)
                        Else
                            .Parameters.AddWithValue("@CheckNumber", Convert.DBNull)
                        End If
                        sqlTemp &= ",CheckNumber=@CheckNumber"

                        If rec.PaymentMethodRef_ListID <> "" Then
                            ' Payment method ListID and FullName are each cleared to NULL when
                            ' empty, independently of each other.
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", rec.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"

                        If rec.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", rec.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"

                        ' As with the other dates, an empty due date leaves the stored one in
                        ' place on update.
                        If rec.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(rec.DueDate))
                            sqlTemp &= ",DueDate=@DueDate"
                        End If

                        If rec.SalesRepRef_ListID <> "" Then
                            ' Sales rep references follow the same always-present,
                            ' clear-when-empty rule as the other references above.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", rec.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        If rec.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", rec.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",SalesRepRef_FullName=@SalesRepRef_FullName"

                        If rec.ShipDate <> "" Then
                            ' ShipDate is parsed with the current culture and is left out when
                            ' empty, the same way as TxnDate and DueDate.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(rec.ShipDate))
                            sqlTemp &= ",ShipDate=@ShipDate"
                        End If

                        If rec.ShipMethodRef_ListID <> "" Then
                            ' Ship method ListID and FullName are cleared to NULL when empty,
                            ' unlike ShipDate just above, which is kept.
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", rec.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"

                        If rec.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", rec.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"

                        If rec.FOB <> "" Then
                            ' FOB is plain text, sent without parsing, and cleared to NULL when
                            ' empty.
                            .Parameters.AddWithValue("@FOB", rec.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        sqlTemp &= ",FOB=@FOB"

                        If rec.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the current culture. With "." as the decimal
                            ' separator, "12.50" gives 12.5. In a culture where "." groups
                            ' thousands, the same text gives 1250.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(rec.Subtotal))
                            sqlTemp &= ",Subtotal=@Subtotal"
                        End If

                        If rec.ItemSalesTaxRef_ListID <> "" Then
                            ' The item sales tax reference is cleared when empty, while the tax
                            ' percentage and total below are kept when empty. An update with a
                            ' blank tax item and blank amounts therefore leaves the old amounts
                            ' beside a NULL reference.
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", rec.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If rec.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", rec.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        If rec.SalesTaxPercentage <> "" Then
                            ' Stored as the number given, so "7.25" becomes 7.25. No scaling to a
                            ' fraction happens here.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(rec.SalesTaxPercentage))
                            sqlTemp &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        If rec.SalesTaxTotal <> "" Then
                            ' Parsed like Subtotal with the default number style, which allows a
                            ' sign, a decimal point and group separators but no currency symbol.
                            ' Text such as "$5" throws FormatException and ends the receipt in the
                            ' Catch.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(rec.SalesTaxTotal))
                            sqlTemp &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        If rec.TotalAmount <> "" Then
                            ' Group separators are accepted, so "1,234.50" gives 1234.50 in a
                            ' culture where "," groups thousands. The value is taken as given and
                            ' is not checked against Subtotal or SalesTaxTotal.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(rec.TotalAmount))
                            sqlTemp &= ",TotalAmount=@TotalAmount"
                        End If

                        ' Currency references follow the skip-when-empty rule, unlike the
                        ' customer, class and template references above. An empty value here
                        ' leaves the stored column unchanged instead of clearing it.
                        If rec.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", rec.CurrencyRef_ListID)
                            sqlTemp &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If rec.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", rec.CurrencyRef_FullName)
                            sqlTemp &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If rec.ExchangeRate <> "" Then
                            ' ExchangeRate is a decimal, so "1.25" is sent as 1.25 without
                            ' rounding on the client side.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(rec.ExchangeRate))
                            sqlTemp &= ",ExchangeRate=@ExchangeRate"
                        End If

                        If rec.TotalAmountInHomeCurrency <> "" Then
                            ' Parsed on its own. Nothing here checks that it equals TotalAmount
                            ' multiplied by ExchangeRate.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(rec.TotalAmountInHomeCurrency))
                            sqlTemp &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If rec.Memo <> "" Then
                            ' The parameter name differs from the column name; only the
                            ' placeholder text has to match the parameter added. The brackets
                            ' quote the column name as an identifier.
                            .Parameters.AddWithValue("@FooMemo", rec.Memo)
                        Else
                            ' @FooMemo carries NULL for an empty memo, because the [Memo] clause
                            ' after the If is always added.
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        sqlTemp &= ",[Memo]=@FooMemo"

                        If rec.CustomerMsgRef_ListID <> "" Then
                            ' Customer message references are cleared to NULL when empty, like the
                            ' customer, class and template references.
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", rec.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        If rec.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", rec.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        If rec.IsToBePrinted <> "" Then
                            ' A Boolean parameter is sent as a SQL bit, so "true" is stored as 1
                            ' and "FALSE" as 0.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(rec.IsToBePrinted))
                            sqlTemp &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If rec.IsToBeEmailed <> "" Then
                            ' Parsed the same way as IsToBePrinted. An empty value leaves the
                            ' stored flag unchanged on update.
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(rec.IsToBeEmailed))
                            sqlTemp &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If rec.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(rec.IsTaxIncluded))
                            sqlTemp &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer tax code and deposit account references also keep their
                        ' stored values when the source is empty. They are not set to NULL.
                        If rec.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", rec.CustSalesTaxCodeRef_ListID)
                            sqlTemp &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If rec.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", rec.CustSalesTaxCodeRef_FullName)
                            sqlTemp &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        If rec.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", rec.DepositToAccountRef_ListID)
                            sqlTemp &= ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If

                        If rec.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", rec.DepositToAccountRef_FullName)
                            sqlTemp &= ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If

                        ' Every card field from here through CCTRI_ClientTransID follows the
                        ' skip-when-empty rule. An update with empty card data leaves the
                        ' previously stored card columns as they were.
                        If rec.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", rec.CCTII_CreditCardNumber)
                            sqlTemp &= ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If

                        If rec.CCTII_ExpirationMonth <> "" Then
                            ' Stored as an integer, so "07" becomes 7 and the leading zero is not
                            ' kept.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(rec.CCTII_ExpirationMonth))
                            sqlTemp &= ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If

                        If rec.CCTII_ExpirationYear <> "" Then
                            ' The year is stored exactly as parsed. A two-digit "27" stays 27; no
                            ' century is added here.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(rec.CCTII_ExpirationYear))
                            sqlTemp &= ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If

                        If rec.CCTII_NameOnCard <> "" Then
                            ' Card text fields are sent unchanged, so any spaces or dashes in the
                            ' source text are stored exactly as they appear.
                            .Parameters.AddWithValue("@CCTII_NameOnCard", rec.CCTII_NameOnCard)
                            sqlTemp &= ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If

                        If rec.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", rec.CCTII_CreditCardAddress)
                            sqlTemp &= ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If

                        If rec.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", rec.CCTII_CreditCardPostalCode)
                            sqlTemp &= ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If

                        If rec.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", rec.CCTII_CommercialCardCode)
                            sqlTemp &= ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If

                        If rec.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", rec.CCTII_TransactionMode)
                            sqlTemp &= ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If

                        If rec.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", rec.CCTII_CreditCardTxnType)
                            sqlTemp &= ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If

                        If rec.CCTRI_ResultCode <> "" Then
                            ' Parsed as a 32-bit integer. Non-numeric text throws, and the whole
                            ' receipt is skipped, not just this column.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(rec.CCTRI_ResultCode))
                            sqlTemp &= ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If

                        If rec.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", rec.CCTRI_ResultMessage)
                            sqlTemp &= ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If

                        If rec.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", rec.CCTRI_CreditCardTransID)
                            sqlTemp &= ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If

                        If rec.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", rec.CCTRI_MerchantAccountNumber)
                            sqlTemp &= ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If

                        If rec.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", rec.CCTRI_AuthorizationCode)
                            sqlTemp &= ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If

                        If rec.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", rec.CCTRI_AVSStreet)
                            sqlTemp &= ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If

                        If rec.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", rec.CCTRI_AVSZip)
                            sqlTemp &= ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If

                        If rec.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", rec.CCTRI_CardSecurityCodeMatch)
                            sqlTemp &= ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If

                        If rec.CCTRI_ReconBatchID <> "" Then
                            ' Stored as text without parsing, unlike the result code and payment
                            ' grouping code, which must be integers.
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", rec.CCTRI_ReconBatchID)
                            sqlTemp &= ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If

                        If rec.CCTRI_PaymentGroupingCode <> "" Then
                            ' Parsed with Int32.Parse like the other numeric card fields, with the
                            ' same sign, spacing and range rules.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(rec.CCTRI_PaymentGroupingCode))
                            sqlTemp &= ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If

                        If rec.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", rec.CCTRI_PaymentStatus)
                            sqlTemp &= ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If

                        If rec.CCTRI_TxnAuthorizationTime <> "" Then
                            ' Parsed with the current culture like the other date fields, and
                            ' written only when non-empty.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(rec.CCTRI_TxnAuthorizationTime))
                            sqlTemp &= ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If

                        If rec.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' Limited to the Int32 range. A stamp above 2147483647 throws
                            ' OverflowException and ends this receipt in the Catch.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(rec.CCTRI_TxnAuthorizationStamp))
                            sqlTemp &= ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If

                        If rec.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", rec.CCTRI_ClientTransID)
                            sqlTemp &= ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If

                        ' Unlike the card fields just above, Other is cleared to NULL when the
                        ' source leaves it empty.
                        If rec.Other <> "" Then
                            ' Other is sent as text without parsing. Only its empty case differs
                            ' from the card fields above.
                            .Parameters.AddWithValue("@Other", rec.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        ' Appended outside the If, so every UPDATE writes Other, exactly as it
                        ' writes the fifteen custom fields below.
                        sqlTemp &= ",Other=@Other"

                        ' Kept as stored when empty, following the same rule as the card fields.
                        If rec.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", rec.ExternalGUID)
                            sqlTemp &= ",ExternalGUID=@ExternalGUID"
                        End If

                        ' All fifteen custom fields are always written, so an empty source value
                        ' clears the stored one on update.
                        If rec.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", rec.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' From here on, each custom clause is appended outside its If. Every
                        ' UPDATE therefore carries all fifteen, whatever the source holds.
                        sqlTemp &= ",CustomField1=@CustomField1"

                        If rec.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", rec.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField2=@CustomField2"

                        If rec.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", rec.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField3=@CustomField3"

                        If rec.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", rec.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField4=@CustomField4"

                        If rec.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", rec.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField5=@CustomField5"

                        If rec.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", rec.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField6=@CustomField6"

                        If rec.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", rec.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField7=@CustomField7"

                        If rec.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", rec.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField8=@CustomField8"

                        If rec.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", rec.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField9=@CustomField9"

                        If rec.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", rec.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField10=@CustomField10"

                        If rec.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", rec.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField11=@CustomField11"

                        If rec.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", rec.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField12=@CustomField12"

                        If rec.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", rec.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField13=@CustomField13"

                        If rec.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", rec.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField14=@CustomField14"

                        If rec.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", rec.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlTemp &= ",CustomField15=@CustomField15"

                        ' UserData is written only when non-empty, so an update never clears a
                        ' stored value here.
                        If rec.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", rec.UserData)
                            sqlTemp &= ",UserData=@UserData"
                        End If


                        ' This only matches when the literal prefix is followed directly by a
                        ' comma, which happens only when TimeCreated was empty. When TimeCreated
                        ' is present, the prefix is followed by "TimeCreated" and nothing is
                        ' replaced. The pattern must match the prefix text exactly, including
                        ' "Set", so changing one without the other leaves the comma in place.
                        sqlTemp = sqlTemp.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        ' The WHERE clause is appended only after every SET clause, because the
                        ' statement text is built strictly left to right. If several rows share
                        ' this TxnID, the UPDATE changes all of them.
                        If rec.TxnID <> "" Then
                            ' The WHERE parameter is added after every SET parameter. SqlClient
                            ' matches parameters by name, so their order in the collection does
                            ' not need to follow their order in the text.
                            .Parameters.AddWithValue("@TxnID", rec.TxnID)
                            ' For a receipt with only TimeCreated and TxnID filled, the text reads
                            ' "UPDATE salesreceipt Set
                            ' TimeCreated=@TimeCreated,CustomerRef_ListID=@CustomerRef_ListID,..."
                            ' followed by " WHERE TxnID=@TxnID". That is 57 SET clauses, 56 of
                            ' which set NULL, and 58 parameters in all.
                            sqlTemp &= " WHERE TxnID=@TxnID"
                        End If


                        ' oConnSQL must already be open. SqlCommand does not open it, and
                        ' ExecuteNonQuery throws on a closed connection, which sends this receipt
                        ' to the Catch below.
                        .Connection = oConnSQL
                        ' Text is already the default command type for a SqlCommand, so this line
                        ' leaves the default in place.
                        .CommandType = CommandType.Text
                        ' The text is assigned only once every SET clause and the WHERE clause are
                        ' in place, so the command never holds a partial statement.
                        .CommandText = sqlTemp
                    End With
                    ' Any exception from the server, such as a type or length mismatch in one
                    ' column, skips the Dispose and the counter below and lands in the Catch.
                    commandSQL.ExecuteNonQuery()
                    ' The row count returned by ExecuteNonQuery is not read. The counter below
                    ' therefore records that a statement ran, not how many rows it changed.
                    ' Several rows sharing the TxnID still add one.
                    commandSQL.Dispose()

                    ' Counted only after the statement ran without an exception.
                    gRowsUpdated += 1

                Else
                    'Perform Insert
                    sqlWhere = ""
                    ' Both lists start empty for each receipt that takes the insert path, so the
                    ' column list comes only from this receipt's fields.
                    sqlValue = ""
                    ' In the insert branches, sqlWhere collects the column names and sqlValue the
                    ' matching placeholders. Each field appends to both in the same order, so the
                    ' two lists always line up position by position.
                    sqlTemp = "INSERT INTO salesreceipt ( "
                    ' A new command again, so no parameter from the count query or from an earlier
                    ' receipt is on it.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID goes first and is the only column added without a leading comma.
                        ' Every later column and placeholder starts with one, so this entry has to
                        ' stay first.
                        If rec.TxnID <> "" Then
                            ' The row's TxnID is the one the record carries, written as given. The
                            ' database does not generate it in this statement.
                            .Parameters.AddWithValue("@TxnID", rec.TxnID)
                            sqlWhere &= "TxnID"
                            sqlValue &= "@TxnID"
                        End If

                        If rec.TimeCreated <> "" Then
                            ' Parsed before any text is appended. On the insert path sqlTemp gains
                            ' its column list only at the very end, so if this throws, the Catch
                            ' logs just "INSERT INTO salesreceipt ( " with no columns.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(rec.TimeCreated))
                            sqlWhere &= ",TimeCreated"
                            sqlValue &= ",@TimeCreated"
                        End If

                        If rec.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(rec.TimeModified))
                            sqlWhere &= ",TimeModified"
                            sqlValue &= ",@TimeModified"
                        End If

                        If rec.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", rec.EditSequence)
                            ' The parameter, the column name and the placeholder are added
                            ' together in each block. Dropping any one of the three leaves a
                            ' placeholder with no parameter, or a column with no value, and the
                            ' server rejects the statement.
                            sqlWhere &= ",EditSequence"
                            sqlValue &= ",@EditSequence"
                        End If

                        ' Parsed the same way as in the update branch. A failure here means no row
                        ' is inserted for this receipt and nothing is counted.
                        If rec.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(rec.TxnNumber))
                            sqlWhere &= ",TxnNumber"
                            sqlValue &= ",@TxnNumber"
                        End If

                        ' On insert, an empty text field is simply not listed, so the new row gets
                        ' NULL or the column's default. The update branch instead sends DBNull
                        ' explicitly for this field.
                        If rec.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", rec.CustomerRef_ListID)
                            sqlWhere &= ",CustomerRef_ListID"
                            sqlValue &= ",@CustomerRef_ListID"
                        End If

                        If rec.CustomerRef_FullName <> "" Then
                            ' Unlike the update branch, an empty FullName here adds no parameter
                            ' at all. The number of parameters on an insert therefore varies with
                            ' how many fields are filled.
                            .Parameters.AddWithValue("@CustomerRef_FullName", rec.CustomerRef_FullName)
                            sqlWhere &= ",CustomerRef_FullName"
                            sqlValue &= ",@CustomerRef_FullName"
                        End If

                        If rec.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", rec.ClassRef_ListID)
                            sqlWhere &= ",ClassRef_ListID"
                            sqlValue &= ",@ClassRef_ListID"
                        End If

                        If rec.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", rec.ClassRef_FullName)
                            sqlWhere &= ",ClassRef_FullName"
                            sqlValue &= ",@ClassRef_FullName"
                        End If

                        If rec.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", rec.TemplateRef_ListID)
                            sqlWhere &= ",TemplateRef_ListID"
                            sqlValue &= ",@TemplateRef_ListID"
                        End If

                        If rec.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", rec.TemplateRef_FullName)
                            sqlWhere &= ",TemplateRef_FullName"
                            sqlValue &= ",@TemplateRef_FullName"
                        End If

                        If rec.TxnDate <> "" Then
                            ' An empty TxnDate leaves the column to NULL or its default. This code
                            ' never fills in a date of its own.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(rec.TxnDate))
                            sqlWhere &= ",TxnDate"
                            sqlValue &= ",@TxnDate"
                        End If

                        If rec.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", rec.RefNumber)
                            sqlWhere &= ",RefNumber"
                            sqlValue &= ",@RefNumber"
                        End If

                        If rec.BillAddress_Addr1 <> "" Then
                            ' Billing and shipping parts are each listed only when non-empty. A
                            ' receipt with only Addr1 and City filled adds exactly two billing
                            ' columns.
                            .Parameters.AddWithValue("@BillAddress_Addr1", rec.BillAddress_Addr1)
                            sqlWhere &= ",BillAddress_Addr1"
                            sqlValue &= ",@BillAddress_Addr1"
                        End If

                        If rec.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", rec.BillAddress_Addr2)
                            sqlWhere &= ",BillAddress_Addr2"
                            sqlValue &= ",@BillAddress_Addr2"
                        End If

                        If rec.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", rec.BillAddress_Addr3)
                            sqlWhere &= ",BillAddress_Addr3"
                            sqlValue &= ",@BillAddress_Addr3"
                        End If

                        If rec.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", rec.BillAddress_Addr4)
                            sqlWhere &= ",BillAddress_Addr4"
                            sqlValue &= ",@BillAddress_Addr4"
                        End If

                        If rec.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", rec.BillAddress_Addr5)
                            sqlWhere &= ",BillAddress_Addr5"
                            sqlValue &= ",@BillAddress_Addr5"
                        End If

                        If rec.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", rec.BillAddress_City)
                            sqlWhere &= ",BillAddress_City"
                            sqlValue &= ",@BillAddress_City"
                        End If

                        If rec.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", rec.BillAddress_State)
                            sqlWhere &= ",BillAddress_State"
                            sqlValue &= ",@BillAddress_State"
                        End If

                        If rec.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", rec.BillAddress_PostalCode)
                            sqlWhere &= ",BillAddress_PostalCode"
                            sqlValue &= ",@BillAddress_PostalCode"
                        End If

                        If rec.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", rec.BillAddress_Country)
                            sqlWhere &= ",BillAddress_Country"
                            sqlValue &= ",@BillAddress_Country"
                        End If

                        If rec.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", rec.BillAddress_Note)
                            sqlWhere &= ",BillAddress_Note"
                            ' BillAddress_Note is the last billing column. The shipping block that
                            ' follows uses the same ten-part order.
                            sqlValue &= ",@BillAddress_Note"
                        End If

                        If rec.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", rec.ShipAddress_Addr1)
                            sqlWhere &= ",ShipAddress_Addr1"
                            sqlValue &= ",@ShipAddress_Addr1"
                        End If

                        If rec.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", rec.ShipAddress_Addr2)
                            sqlWhere &= ",ShipAddress_Addr2"
                            sqlValue &= ",@ShipAddress_Addr2"
                        End If

                        If rec.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", rec.ShipAddress_Addr3)
                            sqlWhere &= ",ShipAddress_Addr3"
                            sqlValue &= ",@ShipAddress_Addr3"
                        End If

                        If rec.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", rec.ShipAddress_Addr4)
                            sqlWhere &= ",ShipAddress_Addr4"
                            sqlValue &= ",@ShipAddress_Addr4"
                        End If

                        If rec.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", rec.ShipAddress_Addr5)
                            sqlWhere &= ",ShipAddress_Addr5"
                            sqlValue &= ",@ShipAddress_Addr5"
                        End If

                        If rec.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", rec.ShipAddress_City)
                            sqlWhere &= ",ShipAddress_City"
                            sqlValue &= ",@ShipAddress_City"
                        End If

                        If rec.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", rec.ShipAddress_State)
                            sqlWhere &= ",ShipAddress_State"
                            sqlValue &= ",@ShipAddress_State"
                        End If

                        If rec.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", rec.ShipAddress_PostalCode)
                            sqlWhere &= ",ShipAddress_PostalCode"
                            sqlValue &= ",@ShipAddress_PostalCode"
                        End If

                        If rec.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", rec.ShipAddress_Country)
                            sqlWhere &= ",ShipAddress_Country"
                            sqlValue &= ",@ShipAddress_Country"
                        End If

                        If rec.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", rec.ShipAddress_Note)
                            sqlWhere &= ",ShipAddress_Note"
                            sqlValue &= ",@ShipAddress_Note"
                        End If

                        If rec.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false" here too. Any other
                            ' text throws before the column is listed, so no row is inserted for
                            ' this receipt.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(rec.IsPending))
                            sqlWhere &= ",IsPending"
                            sqlValue &= ",@IsPending"
                        End If

                        If rec.CheckNumber <> "" Then
                            .Parameters.AddWithValue("@CheckNumber", rec.CheckNumber)
                            sqlWhere &= ",CheckNumber"
                            sqlValue &= ",@CheckNumber"
                        End If

                        If rec.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", rec.PaymentMethodRef_ListID)
                            sqlWhere &= ",PaymentMethodRef_ListID"
                            sqlValue &= ",@PaymentMethodRef_ListID"
                        End If

                        If rec.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", rec.PaymentMethodRef_FullName)
                            sqlWhere &= ",PaymentMethodRef_FullName"
                            sqlValue &= ",@PaymentMethodRef_FullName"
                        End If

                        If rec.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(rec.DueDate))
                            sqlWhere &= ",DueDate"
                            sqlValue &= ",@DueDate"
                        End If

                        If rec.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", rec.SalesRepRef_ListID)
                            sqlWhere &= ",SalesRepRef_ListID"
                            sqlValue &= ",@SalesRepRef_ListID"
                        End If

                        If rec.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", rec.SalesRepRef_FullName)
                            sqlWhere &= ",SalesRepRef_FullName"
                            sqlValue &= ",@SalesRepRef_FullName"
                        End If

                        If rec.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(rec.ShipDate))
                            sqlWhere &= ",ShipDate"
                            sqlValue &= ",@ShipDate"
                        End If

                        If rec.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", rec.ShipMethodRef_ListID)
                            sqlWhere &= ",ShipMethodRef_ListID"
                            sqlValue &= ",@ShipMethodRef_ListID"
                        End If

                        If rec.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", rec.ShipMethodRef_FullName)
                            sqlWhere &= ",ShipMethodRef_FullName"
                            sqlValue &= ",@ShipMethodRef_FullName"
                        End If

                        If rec.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", rec.FOB)
                            sqlWhere &= ",FOB"
                            sqlValue &= ",@FOB"
                        End If

                        If rec.Subtotal <> "" Then
                            ' Subtotal uses the same current-culture parsing as the update branch,
                            ' so the same text stores the same number on either path.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(rec.Subtotal))
                            sqlWhere &= ",Subtotal"
                            sqlValue &= ",@Subtotal"
                        End If

                        If rec.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", rec.ItemSalesTaxRef_ListID)
                            sqlWhere &= ",ItemSalesTaxRef_ListID"
                            sqlValue &= ",@ItemSalesTaxRef_ListID"
                        End If

                        If rec.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", rec.ItemSalesTaxRef_FullName)
                            sqlWhere &= ",ItemSalesTaxRef_FullName"
                            sqlValue &= ",@ItemSalesTaxRef_FullName"
                        End If

                        If rec.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(rec.SalesTaxPercentage))
                            sqlWhere &= ",SalesTaxPercentage"
                            sqlValue &= ",@SalesTaxPercentage"
                        End If

                        If rec.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(rec.SalesTaxTotal))
                            sqlWhere &= ",SalesTaxTotal"
                            sqlValue &= ",@SalesTaxTotal"
                        End If

                        If rec.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(rec.TotalAmount))
                            sqlWhere &= ",TotalAmount"
                            ' TotalAmount is taken as given. This code does not check it against
                            ' Subtotal plus SalesTaxTotal.
                            sqlValue &= ",@TotalAmount"
                        End If

                        If rec.CurrencyRef_ListID <> "" Then
                            ' On insert, the currency references follow the same
                            ' list-when-non-empty rule as every other optional field, so the two
                            ' update rules produce no difference on this path.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", rec.CurrencyRef_ListID)
                            sqlWhere &= ",CurrencyRef_ListID"
                            sqlValue &= ",@CurrencyRef_ListID"
                        End If

                        If rec.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", rec.CurrencyRef_FullName)
                            sqlWhere &= ",CurrencyRef_FullName"
                            sqlValue &= ",@CurrencyRef_FullName"
                        End If

                        If rec.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(rec.ExchangeRate))
                            sqlWhere &= ",ExchangeRate"
                            sqlValue &= ",@ExchangeRate"
                        End If

                        If rec.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(rec.TotalAmountInHomeCurrency))
                            sqlWhere &= ",TotalAmountInHomeCurrency"
                            sqlValue &= ",@TotalAmountInHomeCurrency"
                        End If

                        If rec.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", rec.Memo)
                            ' The same bracketed column and parameter naming as in the update
                            ' branch. An empty memo is not listed, so the column takes NULL or its
                            ' default.
                            sqlWhere &= ",[Memo]"
                            sqlValue &= ",@FooMemo"
                        End If

                        If rec.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", rec.CustomerMsgRef_ListID)
                            sqlWhere &= ",CustomerMsgRef_ListID"
                            sqlValue &= ",@CustomerMsgRef_ListID"
                        End If

                        If rec.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", rec.CustomerMsgRef_FullName)
                            sqlWhere &= ",CustomerMsgRef_FullName"
                            sqlValue &= ",@CustomerMsgRef_FullName"
                        End If

                        If rec.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(rec.IsToBePrinted))
                            sqlWhere &= ",IsToBePrinted"
                            sqlValue &= ",@IsToBePrinted"
                        End If

                        If rec.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(rec.IsToBeEmailed))
                            sqlWhere &= ",IsToBeEmailed"
                            sqlValue &= ",@IsToBeEmailed"
                        End If

                        If rec.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(rec.IsTaxIncluded))
                            sqlWhere &= ",IsTaxIncluded"
                            sqlValue &= ",@IsTaxIncluded"
                        End If

                        If rec.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", rec.CustSalesTaxCodeRef_ListID)
                            sqlWhere &= ",CustSalesTaxCodeRef_ListID"
                            sqlValue &= ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If rec.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", rec.CustSalesTaxCodeRef_FullName)
                            sqlWhere &= ",CustSalesTaxCodeRef_FullName"
                            sqlValue &= ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If rec.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", rec.DepositToAccountRef_ListID)
                            sqlWhere &= ",DepositToAccountRef_ListID"
                            sqlValue &= ",@DepositToAccountRef_ListID"
                        End If

                        If rec.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", rec.DepositToAccountRef_FullName)
                            sqlWhere &= ",DepositToAccountRef_FullName"
                            ' Deposit account references are listed only when present. This
                            ' matches the update branch, which keeps them when empty.
                            sqlValue &= ",@DepositToAccountRef_FullName"
                        End If

                        If rec.CCTII_CreditCardNumber <> "" Then
                            ' Card columns are listed only when present, so a receipt with no card
                            ' data adds none of them.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", rec.CCTII_CreditCardNumber)
                            sqlWhere &= ",CCTII_CreditCardNumber"
                            sqlValue &= ",@CCTII_CreditCardNumber"
                        End If

                        If rec.CCTII_ExpirationMonth <> "" Then
                            ' "07" parses to 7, and "7 " also gives 7, because Int32.Parse allows
                            ' surrounding spaces.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(rec.CCTII_ExpirationMonth))
                            sqlWhere &= ",CCTII_ExpirationMonth"
                            sqlValue &= ",@CCTII_ExpirationMonth"
                        End If

                        If rec.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(rec.CCTII_ExpirationYear))
                            sqlWhere &= ",CCTII_ExpirationYear"
                            sqlValue &= ",@CCTII_ExpirationYear"
                        End If

                        If rec.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", rec.CCTII_NameOnCard)
                            sqlWhere &= ",CCTII_NameOnCard"
                            sqlValue &= ",@CCTII_NameOnCard"
                        End If

                        If rec.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", rec.CCTII_CreditCardAddress)
                            sqlWhere &= ",CCTII_CreditCardAddress"
                            sqlValue &= ",@CCTII_CreditCardAddress"
                        End If

                        If rec.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", rec.CCTII_CreditCardPostalCode)
                            sqlWhere &= ",CCTII_CreditCardPostalCode"
                            sqlValue &= ",@CCTII_CreditCardPostalCode"
                        End If

                        If rec.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", rec.CCTII_CommercialCardCode)
                            sqlWhere &= ",CCTII_CommercialCardCode"
                            sqlValue &= ",@CCTII_CommercialCardCode"
                        End If

                        If rec.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", rec.CCTII_TransactionMode)
                            sqlWhere &= ",CCTII_TransactionMode"
                            sqlValue &= ",@CCTII_TransactionMode"
                        End If

                        If rec.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", rec.CCTII_CreditCardTxnType)
                            sqlWhere &= ",CCTII_CreditCardTxnType"
                            sqlValue &= ",@CCTII_CreditCardTxnType"
                        End If

                        If rec.CCTRI_ResultCode <> "" Then
                            ' A result code that fails to parse stops the insert for the whole
                            ' receipt, the same as in the update branch.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(rec.CCTRI_ResultCode))
                            sqlWhere &= ",CCTRI_ResultCode"
                            sqlValue &= ",@CCTRI_ResultCode"
                        End If

                        If rec.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", rec.CCTRI_ResultMessage)
                            sqlWhere &= ",CCTRI_ResultMessage"
                            sqlValue &= ",@CCTRI_ResultMessage"
                        End If

                        If rec.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", rec.CCTRI_CreditCardTransID)
                            sqlWhere &= ",CCTRI_CreditCardTransID"
                            sqlValue &= ",@CCTRI_CreditCardTransID"
                        End If

                        If rec.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", rec.CCTRI_MerchantAccountNumber)
                            sqlWhere &= ",CCTRI_MerchantAccountNumber"
                            sqlValue &= ",@CCTRI_MerchantAccountNumber"
                        End If

                        If rec.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", rec.CCTRI_AuthorizationCode)
                            sqlWhere &= ",CCTRI_AuthorizationCode"
                            sqlValue &= ",@CCTRI_AuthorizationCode"
                        End If

                        If rec.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", rec.CCTRI_AVSStreet)
                            sqlWhere &= ",CCTRI_AVSStreet"
                            sqlValue &= ",@CCTRI_AVSStreet"
                        End If

                        If rec.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", rec.CCTRI_AVSZip)
                            sqlWhere &= ",CCTRI_AVSZip"
                            sqlValue &= ",@CCTRI_AVSZip"
                        End If

                        If rec.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", rec.CCTRI_CardSecurityCodeMatch)
                            sqlWhere &= ",CCTRI_CardSecurityCodeMatch"
                            sqlValue &= ",@CCTRI_CardSecurityCodeMatch"
                        End If

                        If rec.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", rec.CCTRI_ReconBatchID)
                            sqlWhere &= ",CCTRI_ReconBatchID"
                            sqlValue &= ",@CCTRI_ReconBatchID"
                        End If

                        If rec.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(rec.CCTRI_PaymentGroupingCode))
                            sqlWhere &= ",CCTRI_PaymentGroupingCode"
                            sqlValue &= ",@CCTRI_PaymentGroupingCode"
                        End If

                        If rec.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", rec.CCTRI_PaymentStatus)
                            sqlWhere &= ",CCTRI_PaymentStatus"
                            sqlValue &= ",@CCTRI_PaymentStatus"
                        End If

                        If rec.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(rec.CCTRI_TxnAuthorizationTime))
                            sqlWhere &= ",CCTRI_TxnAuthorizationTime"
                            sqlValue &= ",@CCTRI_TxnAuthorizationTime"
                        End If

                        If rec.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(rec.CCTRI_TxnAuthorizationStamp))
                            sqlWhere &= ",CCTRI_TxnAuthorizationStamp"
                            sqlValue &= ",@CCTRI_TxnAuthorizationStamp"
                        End If

                        If rec.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", rec.CCTRI_ClientTransID)
                            sqlWhere &= ",CCTRI_ClientTransID"
                            ' This is the last of the card fields. From here to the custom fields,
                            ' only Other and ExternalGUID remain optional.
                            sqlValue &= ",@CCTRI_ClientTransID"
                        End If

                        If rec.Other <> "" Then
                            ' On insert, Other is listed only when non-empty. The update branch
                            ' always writes it and sends NULL when it is empty.
                            .Parameters.AddWithValue("@Other", rec.Other)
                            sqlWhere &= ",Other"
                            sqlValue &= ",@Other"
                        End If

                        If rec.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", rec.ExternalGUID)
                            sqlWhere &= ",ExternalGUID"
                            ' ExternalGUID is stored as text, with no check of its format.
                            sqlValue &= ",@ExternalGUID"
                        End If


                        ' Custom fields are always listed, with DBNull when empty. The column
                        ' therefore receives an explicit NULL, which overrides any default defined
                        ' on it.
                        If rec.CustomField1 <> "" Then
                            ' Every custom field is listed, so each header INSERT names at least
                            ' these fifteen columns, even for a receipt with nothing else filled.
                            .Parameters.AddWithValue("@CustomField1", rec.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField1"
                        sqlValue &= ",@CustomField1"

                        If rec.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", rec.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField2"
                        sqlValue &= ",@CustomField2"

                        If rec.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", rec.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField3"
                        sqlValue &= ",@CustomField3"

                        If rec.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", rec.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField4"
                        sqlValue &= ",@CustomField4"

                        If rec.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", rec.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField5"
                        sqlValue &= ",@CustomField5"

                        If rec.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", rec.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField6"
                        sqlValue &= ",@CustomField6"

                        If rec.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", rec.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField7"
                        sqlValue &= ",@CustomField7"

                        If rec.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", rec.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField8"
                        sqlValue &= ",@CustomField8"

                        If rec.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", rec.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField9"
                        sqlValue &= ",@CustomField9"

                        If rec.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", rec.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField10"
                        sqlValue &= ",@CustomField10"

                        If rec.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", rec.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField11"
                        sqlValue &= ",@CustomField11"

                        If rec.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", rec.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField12"
                        sqlValue &= ",@CustomField12"

                        If rec.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", rec.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField13"
                        sqlValue &= ",@CustomField13"

                        If rec.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", rec.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField14"
                        sqlValue &= ",@CustomField14"

                        If rec.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", rec.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlWhere &= ",CustomField15"
                        sqlValue &= ",@CustomField15"

                        ' Listed only when non-empty, so a new row without user data gets NULL or
                        ' the column default.
                        If rec.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", rec.UserData)
                            sqlWhere &= ",UserData"
                            ' UserData is the last optional column. When it is empty, the
                            ' statement's final column is CustomField15.
                            sqlValue &= ",@UserData"
                        End If


                        ' For a receipt with only TxnID and TimeCreated set, this gives "INSERT
                        ' INTO salesreceipt ( TxnID,TimeCreated,CustomField1,...,CustomField15 )
                        ' VALUES ( @TxnID,@TimeCreated,@CustomField1,...,@CustomField15 )": 17
                        ' columns and 17 parameters.
                        sqlTemp &= sqlWhere & " ) VALUES ( " & sqlValue & " )"

                        ' The same connection serves every statement in this method, one after
                        ' another. No transaction is set on any command, so each statement takes
                        ' effect on its own.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlTemp
                    End With
                    ' If the table enforces a unique key on TxnID, a row that already exists with
                    ' this TxnID raises SqlException here and the receipt goes to the Catch
                    ' without being counted.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counted only after the insert ran without an exception. A receipt that fails
                    ' is not counted as added or updated.
                    gRowsAdded += 1
                End If

                ' The first argument counts only successful writes, added plus updated. A receipt
                ' that failed above is not included, so the reported position can finish below
                ' gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only after the header statement succeeded. A receipt whose
                ' header failed adds nothing here, although its lines are still written in the
                ' line pass below, because that pass walks the whole list again.
                cntRows += rec.salesReceiptLineRetList.Count
                ' Counts the groups of each receipt, not the lines inside them. This matches the
                ' group pass, where progress is reported once per group.
                cntRowsGroup += rec.salesReceiptLineGroupRetList.Count

            Catch ex As Exception
                ' sqlTemp holds the statement text as far as it had been built, with placeholders
                ' rather than values. After logging, the loop continues with the next receipt.
                ' That receipt's counters and child totals are not advanced, because those steps
                ' sit after the failing statement.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & rec.TxnID & ". " & sqlTemp & " " & ex.Message, gMyName, False)
                ' The fourth argument is an empty string here, while the calls in AddRecords,
                ' DeleteRecords and RefreshRecords pass gIDKEYUpdating in that position.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

        ' The child passes run only after every header has been attempted. They walk the full list
        ' again, including receipts whose header write failed, so child rows can be rebuilt for a
        ' receipt with no up-to-date header.
        If gSupportSubTablesPopulate Then
            'SalesReceiptLineRet PopulateSQL 
            For Each rec In _salesReceiptList
                ' Receipts without plain lines skip the delete call as well as the inserts. Lines
                ' stored earlier for such a receipt are therefore not touched by this pass.
                If rec.salesReceiptLineRetList.Count > 0 Then
                    ' This Try wraps the delete and every insert for one receipt. A failing line
                    ' ends that receipt's line pass but not the loop over receipts.
                    Try
                        ' Cancelling here leaves the group pass unrun. Lines already rebuilt for
                        ' earlier receipts in this pass stay as written.
                        If gCancel Then
                            ' Cancellation is checked once per receipt that has lines, not between
                            ' lines. A receipt whose lines have started is finished before the
                            ' next check.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Called once per receipt before any of its lines are inserted. Whatever
                        ' it removes by TxnID is gone before the new rows are written, so the rows
                        ' inserted below cannot be among them.
                        DeleteChildRecordFromDB("salesreceiptlineret", rec.TxnID)

                        ' Raised once per receipt with lines, naming the table, before the first
                        ' insert. The matching ChildTableEvent with an empty name is raised only
                        ' if every line of the receipt succeeds.
                        RaiseEvent ChildTableEvent("SalesReceiptLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")

                        ' Counted per receipt. It restarts for each receipt that has lines.
                        Dim cntDetail As Long = 0
                        ' Lines are inserted in list order. SeqNum, when set, is written from the
                        ' line's own value, not from its position in this loop.
                        For Each detailRec In rec.salesReceiptLineRetList
                            ' Example: two receipts with written headers, holding 3 and 2 lines,
                            ' give cntRows 5. The events then read (1,5), (2,5), (3,5), (1,5),
                            ' (2,5).
                            cntDetail += 1
                            ' cntDetail restarts at 1 for each receipt. The second argument comes
                            ' from cntRows, which the header pass filled from the line counts of
                            ' successfully written receipts.
                            RaiseEvent ChildRecordEvent(cntDetail, cntRows)

                            ' Reset for every line, so each INSERT names only the columns this
                            ' line fills.
                            sqlWhere = ""
                            sqlValue = ""
                            sqlTemp = "INSERT INTO salesreceiptlineret ( "
                            ' Each line gets a new command, so the parameter names used for the
                            ' previous line, such as @Amount, cannot collide with this one.
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is the one column added without a leading comma. Every
                                ' later column and placeholder begins with one, so it has to be
                                ' appended first.
                                If detailRec.TxnLineID <> "" Then
                                    ' No column in this insert takes rec.TxnID directly. Every
                                    ' value written comes from the line's own properties.
                                    .Parameters.AddWithValue("@TxnLineID", detailRec.TxnLineID)
                                    sqlWhere &= "TxnLineID"
                                    sqlValue &= "@TxnLineID"
                                End If

                                ' Line text fields are listed only when non-empty. Empty ones
                                ' leave the column to NULL or its default on the new row.
                                If detailRec.ItemRef_ListID <> "" Then
                                    ' Item references are listed only when present, so a line
                                    ' without an item leaves both columns to NULL or their
                                    ' defaults.
                                    .Parameters.AddWithValue("@ItemRef_ListID", detailRec.ItemRef_ListID)
                                    sqlWhere &= ",ItemRef_ListID"
                                    sqlValue &= ",@ItemRef_ListID"
                                End If

                                If detailRec.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", detailRec.ItemRef_FullName)
                                    sqlWhere &= ",ItemRef_FullName"
                                    sqlValue &= ",@ItemRef_FullName"
                                End If

                                If detailRec.[Desc] <> "" Then
                                    ' DESC is a T-SQL keyword, so the column name is bracketed to
                                    ' be read as an identifier. The placeholder uses its own name.
                                    .Parameters.AddWithValue("@FooDesc", detailRec.[Desc])
                                    sqlWhere &= ",[Desc]"
                                    sqlValue &= ",@FooDesc"
                                End If

                                If detailRec.Quantity <> "" Then
                                    ' Quantity is parsed as a decimal with the current culture, so
                                    ' "2.5" gives 2.5 where "." is the decimal separator.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(detailRec.Quantity))
                                    sqlWhere &= ",Quantity"
                                    sqlValue &= ",@Quantity"
                                End If

                                If detailRec.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", detailRec.UnitOfMeasure)
                                    sqlWhere &= ",UnitOfMeasure"
                                    ' UnitOfMeasure is stored as text beside Quantity. The
                                    ' quantity is not converted between units here.
                                    sqlValue &= ",@UnitOfMeasure"
                                End If

                                If detailRec.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", detailRec.OverrideUOMSetRef_ListID)
                                    sqlWhere &= ",OverrideUOMSetRef_ListID"
                                    ' The override unit set ListID and FullName are each listed on
                                    ' their own, only when non-empty.
                                    sqlValue &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If detailRec.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", detailRec.OverrideUOMSetRef_FullName)
                                    sqlWhere &= ",OverrideUOMSetRef_FullName"
                                    sqlValue &= ",@OverrideUOMSetRef_FullName"
                                End If

                                If detailRec.Rate <> "" Then
                                    ' Rate and RatePercent are separate columns. A line may fill
                                    ' either, both or neither, and each is parsed as a decimal
                                    ' independently.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(detailRec.Rate))
                                    sqlWhere &= ",Rate"
                                    sqlValue &= ",@Rate"
                                End If

                                If detailRec.RatePercent <> "" Then
                                    ' Stored as given, so "10" becomes 10. No division into a
                                    ' fraction happens here.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(detailRec.RatePercent))
                                    sqlWhere &= ",RatePercent"
                                    sqlValue &= ",@RatePercent"
                                End If

                                If detailRec.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", detailRec.ClassRef_ListID)
                                    sqlWhere &= ",ClassRef_ListID"
                                    ' A line's class reference comes from the line itself. It is
                                    ' independent of the receipt's class columns in salesreceipt.
                                    sqlValue &= ",@ClassRef_ListID"
                                End If

                                If detailRec.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", detailRec.ClassRef_FullName)
                                    sqlWhere &= ",ClassRef_FullName"
                                    sqlValue &= ",@ClassRef_FullName"
                                End If

                                If detailRec.Amount <> "" Then
                                    ' Amount is parsed from its text and not recomputed. A line
                                    ' with Quantity 2, Rate 10 and Amount "30" stores 30.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(detailRec.Amount))
                                    sqlWhere &= ",Amount"
                                    sqlValue &= ",@Amount"
                                End If

                                If detailRec.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(detailRec.TaxAmount))
                                    sqlWhere &= ",TaxAmount"
                                    ' TaxAmount is stored as given. Nothing here derives it from
                                    ' Amount or from a tax code.
                                    sqlValue &= ",@TaxAmount"
                                End If

                                If detailRec.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", detailRec.InvSiteRef_ListID)
                                    sqlWhere &= ",InvSiteRef_ListID"
                                    ' Site and location references, four columns in all, are each
                                    ' listed only when non-empty.
                                    sqlValue &= ",@InvSiteRef_ListID"
                                End If

                                If detailRec.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", detailRec.InvSiteRef_FullName)
                                    sqlWhere &= ",InvSiteRef_FullName"
                                    sqlValue &= ",@InvSiteRef_FullName"
                                End If

                                If detailRec.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", detailRec.InvSiteLocRef_ListID)
                                    sqlWhere &= ",InvSiteLocRef_ListID"
                                    sqlValue &= ",@InvSiteLocRef_ListID"
                                End If

                                If detailRec.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", detailRec.InvSiteLocRef_FullName)
                                    sqlWhere &= ",InvSiteLocRef_FullName"
                                    sqlValue &= ",@InvSiteLocRef_FullName"
                                End If

                                If detailRec.SerialNumber <> "" Then
                                    ' Serial and lot numbers are text, stored exactly as given.
                                    .Parameters.AddWithValue("@SerialNumber", detailRec.SerialNumber)
                                    sqlWhere &= ",SerialNumber"
                                    sqlValue &= ",@SerialNumber"
                                End If

                                If detailRec.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", detailRec.LotNumber)
                                    sqlWhere &= ",LotNumber"
                                    sqlValue &= ",@LotNumber"
                                End If

                                If detailRec.ServiceDate <> "" Then
                                    ' An empty service date is left out, giving NULL or the column
                                    ' default on the new line.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(detailRec.ServiceDate))
                                    sqlWhere &= ",ServiceDate"
                                    sqlValue &= ",@ServiceDate"
                                End If

                                If detailRec.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", detailRec.SalesTaxCodeRef_ListID)
                                    sqlWhere &= ",SalesTaxCodeRef_ListID"
                                    ' A line's sales tax code references are written independently
                                    ' of the receipt's CustSalesTaxCodeRef columns.
                                    sqlValue &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If detailRec.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", detailRec.SalesTaxCodeRef_FullName)
                                    sqlWhere &= ",SalesTaxCodeRef_FullName"
                                    sqlValue &= ",@SalesTaxCodeRef_FullName"
                                End If

                                If detailRec.Other1 <> "" Then
                                    ' Other1 and Other2 are plain text columns, listed only when
                                    ' non-empty.
                                    .Parameters.AddWithValue("@Other1", detailRec.Other1)
                                    sqlWhere &= ",Other1"
                                    sqlValue &= ",@Other1"
                                End If

                                If detailRec.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", detailRec.Other2)
                                    sqlWhere &= ",Other2"
                                    sqlValue &= ",@Other2"
                                End If


                                ' Card fields on a line use the same skip-when-empty rule and the
                                ' same parsing as on the header.
                                If detailRec.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", detailRec.CCTII_CreditCardNumber)
                                    sqlWhere &= ",CCTII_CreditCardNumber"
                                    sqlValue &= ",@CCTII_CreditCardNumber"
                                End If

                                If detailRec.CCTII_ExpirationMonth <> "" Then
                                    ' Card expiration fields on a line are parsed like those on
                                    ' the header. "07" becomes 7, and non-numeric text ends this
                                    ' receipt's line pass in the Catch.
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(detailRec.CCTII_ExpirationMonth))
                                    sqlWhere &= ",CCTII_ExpirationMonth"
                                    sqlValue &= ",@CCTII_ExpirationMonth"
                                End If

                                If detailRec.CCTII_ExpirationYear <> "" Then
                                    ' A year that is not a plain integer, such as "27.0", throws
                                    ' FormatException here and ends this receipt's line pass.
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(detailRec.CCTII_ExpirationYear))
                                    sqlWhere &= ",CCTII_ExpirationYear"
                                    sqlValue &= ",@CCTII_ExpirationYear"
                                End If

                                If detailRec.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", detailRec.CCTII_NameOnCard)
                                    sqlWhere &= ",CCTII_NameOnCard"
                                    sqlValue &= ",@CCTII_NameOnCard"
                                End If

                                If detailRec.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", detailRec.CCTII_CreditCardAddress)
                                    sqlWhere &= ",CCTII_CreditCardAddress"
                                    sqlValue &= ",@CCTII_CreditCardAddress"
                                End If

                                If detailRec.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", detailRec.CCTII_CreditCardPostalCode)
                                    sqlWhere &= ",CCTII_CreditCardPostalCode"
                                    sqlValue &= ",@CCTII_CreditCardPostalCode"
                                End If

                                If detailRec.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", detailRec.CCTII_CommercialCardCode)
                                    sqlWhere &= ",CCTII_CommercialCardCode"
                                    sqlValue &= ",@CCTII_CommercialCardCode"
                                End If

                                If detailRec.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", detailRec.CCTII_TransactionMode)
                                    sqlWhere &= ",CCTII_TransactionMode"
                                    sqlValue &= ",@CCTII_TransactionMode"
                                End If

                                If detailRec.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", detailRec.CCTII_CreditCardTxnType)
                                    sqlWhere &= ",CCTII_CreditCardTxnType"
                                    sqlValue &= ",@CCTII_CreditCardTxnType"
                                End If

                                If detailRec.CCTRI_ResultCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(detailRec.CCTRI_ResultCode))
                                    sqlWhere &= ",CCTRI_ResultCode"
                                    sqlValue &= ",@CCTRI_ResultCode"
                                End If

                                If detailRec.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", detailRec.CCTRI_ResultMessage)
                                    sqlWhere &= ",CCTRI_ResultMessage"
                                    sqlValue &= ",@CCTRI_ResultMessage"
                                End If

                                If detailRec.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", detailRec.CCTRI_CreditCardTransID)
                                    sqlWhere &= ",CCTRI_CreditCardTransID"
                                    sqlValue &= ",@CCTRI_CreditCardTransID"
                                End If

                                If detailRec.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", detailRec.CCTRI_MerchantAccountNumber)
                                    sqlWhere &= ",CCTRI_MerchantAccountNumber"
                                    sqlValue &= ",@CCTRI_MerchantAccountNumber"
                                End If

                                If detailRec.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", detailRec.CCTRI_AuthorizationCode)
                                    sqlWhere &= ",CCTRI_AuthorizationCode"
                                    sqlValue &= ",@CCTRI_AuthorizationCode"
                                End If

                                If detailRec.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", detailRec.CCTRI_AVSStreet)
                                    sqlWhere &= ",CCTRI_AVSStreet"
                                    sqlValue &= ",@CCTRI_AVSStreet"
                                End If

                                If detailRec.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", detailRec.CCTRI_AVSZip)
                                    sqlWhere &= ",CCTRI_AVSZip"
                                    sqlValue &= ",@CCTRI_AVSZip"
                                End If

                                If detailRec.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", detailRec.CCTRI_CardSecurityCodeMatch)
                                    sqlWhere &= ",CCTRI_CardSecurityCodeMatch"
                                    sqlValue &= ",@CCTRI_CardSecurityCodeMatch"
                                End If

                                If detailRec.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", detailRec.CCTRI_ReconBatchID)
                                    sqlWhere &= ",CCTRI_ReconBatchID"
                                    sqlValue &= ",@CCTRI_ReconBatchID"
                                End If

                                If detailRec.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(detailRec.CCTRI_PaymentGroupingCode))
                                    sqlWhere &= ",CCTRI_PaymentGroupingCode"
                                    sqlValue &= ",@CCTRI_PaymentGroupingCode"
                                End If

                                If detailRec.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", detailRec.CCTRI_PaymentStatus)
                                    sqlWhere &= ",CCTRI_PaymentStatus"
                                    sqlValue &= ",@CCTRI_PaymentStatus"
                                End If

                                If detailRec.CCTRI_TxnAuthorizationTime <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(detailRec.CCTRI_TxnAuthorizationTime))
                                    sqlWhere &= ",CCTRI_TxnAuthorizationTime"
                                    sqlValue &= ",@CCTRI_TxnAuthorizationTime"
                                End If

                                If detailRec.CCTRI_TxnAuthorizationStamp <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(detailRec.CCTRI_TxnAuthorizationStamp))
                                    sqlWhere &= ",CCTRI_TxnAuthorizationStamp"
                                    sqlValue &= ",@CCTRI_TxnAuthorizationStamp"
                                End If

                                If detailRec.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", detailRec.CCTRI_ClientTransID)
                                    sqlWhere &= ",CCTRI_ClientTransID"
                                    ' This is the last card column on a line. After it come the
                                    ' fifteen custom fields that every line INSERT names.
                                    sqlValue &= ",@CCTRI_ClientTransID"
                                End If

                                ' Listed even when empty, so each inserted line gets an explicit
                                ' NULL in every custom field rather than a column default.
                                If detailRec.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", detailRec.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Appended outside the If, so every line INSERT carries
                                ' CustomField1 to CustomField15.
                                sqlWhere &= ",CustomField1"
                                sqlValue &= ",@CustomField1"

                                If detailRec.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", detailRec.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField2"
                                sqlValue &= ",@CustomField2"

                                If detailRec.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", detailRec.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField3"
                                sqlValue &= ",@CustomField3"

                                If detailRec.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", detailRec.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField4"
                                sqlValue &= ",@CustomField4"

                                If detailRec.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", detailRec.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField5"
                                sqlValue &= ",@CustomField5"

                                If detailRec.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", detailRec.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField6"
                                sqlValue &= ",@CustomField6"

                                If detailRec.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", detailRec.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField7"
                                sqlValue &= ",@CustomField7"

                                If detailRec.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", detailRec.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField8"
                                sqlValue &= ",@CustomField8"

                                If detailRec.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", detailRec.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField9"
                                sqlValue &= ",@CustomField9"

                                If detailRec.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", detailRec.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField10"
                                sqlValue &= ",@CustomField10"

                                If detailRec.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", detailRec.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField11"
                                sqlValue &= ",@CustomField11"

                                If detailRec.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", detailRec.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField12"
                                sqlValue &= ",@CustomField12"

                                If detailRec.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", detailRec.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField13"
                                sqlValue &= ",@CustomField13"

                                If detailRec.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", detailRec.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField14"
                                sqlValue &= ",@CustomField14"

                                If detailRec.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", detailRec.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField15"
                                sqlValue &= ",@CustomField15"

                                ' PARENT_IDKEY is written only when non-empty. The column is
                                ' otherwise left to NULL or its default.
                                If detailRec.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", detailRec.PARENT_IDKEY)
                                    sqlWhere &= ",PARENT_IDKEY"
                                    sqlValue &= ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY follows the same rule. It is omitted when
                                ' empty and written as given otherwise.
                                If detailRec.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", detailRec.GroupPARENT_IDKEY)
                                    sqlWhere &= ",GroupPARENT_IDKEY"
                                    sqlValue &= ",@GroupPARENT_IDKEY"
                                End If

                                ' A value of -1 means no sequence number, and the column is then
                                ' left out. Otherwise the number is sent as its text form, for
                                ' example 3 becomes "3", and the server converts it to the column
                                ' type.
                                If detailRec.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", detailRec.SeqNum.ToString)
                                    sqlWhere &= ",SeqNum"
                                    sqlValue &= ",@SeqNum"
                                End If

                                ' A line with only TxnLineID and Amount filled and SeqNum 3 gives
                                ' 18 columns: TxnLineID, Amount, CustomField1 to CustomField15 and
                                ' SeqNum, with the same 18 placeholders in the same order.
                                sqlTemp &= sqlWhere & " ) VALUES ( " & sqlValue & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                ' CommandText is set only after the column and value lists are
                                ' closed, so the command never runs a partial statement.
                                .CommandText = sqlTemp
                            End With
                            ' Each line is its own round trip to the server. A receipt with 40
                            ' lines sends one delete and then 40 separate INSERT statements.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' Raised only when every line of this receipt was inserted. After a
                        ' failure the Catch runs instead and this event is not raised.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops the remaining lines of this receipt only. The delete
                        ' above and the lines inserted before the failure are not undone by this
                        ' code. ChildTableEvent("") is not raised for this receipt, and the loop
                        ' moves on to the next one.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & rec.TxnID & ". " & sqlTemp & " " & ex.Message, gMyName, False)
                        ' The message carries the receipt's TxnID, not the failing line's. The
                        ' sqlTemp in it is either just the prefix, when a parse failed, or the
                        ' full line statement, when the server rejected it.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next

            'SalesReceiptLineGroupRet PopulateSQL
            For Each rec In _salesReceiptList
                ' Same structure as the line pass. A receipt with no groups skips both the delete
                ' and the inserts, so group rows stored for it earlier are left alone.
                If rec.salesReceiptLineGroupRetList.Count > 0 Then
                    ' One Try covers the group delete, every group row and every line inside those
                    ' groups for this receipt.
                    Try
                        ' Cancelling here stops the group pass part way. Receipts before this one
                        ' have had their groups and group lines rebuilt; the rest keep their
                        ' stored rows.
                        If gCancel Then
                            ' Checked once per receipt that has groups. Groups and group lines
                            ' within a receipt are not interrupted by a cancel.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Clears group rows by the receipt's TxnID before any group is inserted.
                        ' This mirrors the plain line pass above, which runs first, so its delete
                        ' by TxnID has already happened before any group line for this receipt is
                        ' written here.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", rec.TxnID)

                        ' The announced table is the group table, even though the lines inside
                        ' groups go to salesreceiptlineret within this same block.
                        RaiseEvent ChildTableEvent("SalesReceiptLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")

                        ' Counted per receipt, one step for each group, regardless of how many
                        ' lines that group contains.
                        Dim cntGroupDetail As Long = 0
                        ' Groups are written in list order, and each group is followed at once by
                        ' its own lines before the next group starts.
                        For Each detailRec In rec.salesReceiptLineGroupRetList
                            ' Example: two receipts with written headers, holding 2 groups and 1
                            ' group, give cntRowsGroup 3. The events then read (1,3), (2,3),
                            ' (1,3), no matter how many lines each group holds.
                            cntGroupDetail += 1
                            ' Progress here is counted per group. The lines inside each group are
                            ' not included in this count.
                            RaiseEvent ChildRecordEvent(cntGroupDetail, cntRowsGroup)

                            sqlWhere = ""
                            sqlValue = ""
                            sqlTemp = "INSERT INTO salesreceiptlinegroupret ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' The group's TxnLineID is also the key given to the line delete
                                ' further down. A group without one still reaches that delete,
                                ' with an empty string as its key.
                                If detailRec.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", detailRec.TxnLineID)
                                    sqlWhere &= "TxnLineID"
                                    sqlValue &= "@TxnLineID"
                                End If

                                If detailRec.ItemGroupRef_ListID <> "" Then
                                    ' A group row stores item group references, where a line row
                                    ' stores ItemRef columns.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", detailRec.ItemGroupRef_ListID)
                                    sqlWhere &= ",ItemGroupRef_ListID"
                                    sqlValue &= ",@ItemGroupRef_ListID"
                                End If

                                If detailRec.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", detailRec.ItemGroupRef_FullName)
                                    sqlWhere &= ",ItemGroupRef_FullName"
                                    sqlValue &= ",@ItemGroupRef_FullName"
                                End If

                                If detailRec.[Desc] <> "" Then
                                    ' Desc uses the same bracketed column name and @FooDesc
                                    ' placeholder as the line inserts.
                                    .Parameters.AddWithValue("@FooDesc", detailRec.[Desc])
                                    sqlWhere &= ",[Desc]"
                                    sqlValue &= ",@FooDesc"
                                End If

                                If detailRec.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(detailRec.Quantity))
                                    sqlWhere &= ",Quantity"
                                    ' The group's Quantity is parsed as a decimal with the current
                                    ' culture, the same way as a line's.
                                    sqlValue &= ",@Quantity"
                                End If

                                If detailRec.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", detailRec.UnitOfMeasure)
                                    sqlWhere &= ",UnitOfMeasure"
                                    sqlValue &= ",@UnitOfMeasure"
                                End If

                                If detailRec.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", detailRec.OverrideUOMSetRef_ListID)
                                    sqlWhere &= ",OverrideUOMSetRef_ListID"
                                    sqlValue &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If detailRec.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", detailRec.OverrideUOMSetRef_FullName)
                                    sqlWhere &= ",OverrideUOMSetRef_FullName"
                                    sqlValue &= ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Parsed with Convert.ToBoolean, so only "true" or "false" in any
                                ' letter case are accepted. Any other text throws and stops this
                                ' receipt's group pass.
                                If detailRec.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(detailRec.IsPrintItemsInGroup))
                                    sqlWhere &= ",IsPrintItemsInGroup"
                                    sqlValue &= ",@IsPrintItemsInGroup"
                                End If

                                ' The group total is parsed with the current culture like the
                                ' other amounts, and written only when non-empty.
                                If detailRec.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(detailRec.TotalAmount))
                                    sqlWhere &= ",TotalAmount"
                                    sqlValue &= ",@TotalAmount"
                                End If

                                If detailRec.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(detailRec.ServiceDate))
                                    sqlWhere &= ",ServiceDate"
                                    ' The group's ServiceDate is optional and parsed with the
                                    ' current culture, like the line dates.
                                    sqlValue &= ",@ServiceDate"
                                End If

                                If detailRec.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", detailRec.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Groups carry the same fifteen always-listed custom fields as
                                ' headers and lines.
                                sqlWhere &= ",CustomField1"
                                sqlValue &= ",@CustomField1"

                                If detailRec.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", detailRec.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField2"
                                sqlValue &= ",@CustomField2"

                                If detailRec.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", detailRec.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField3"
                                sqlValue &= ",@CustomField3"

                                If detailRec.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", detailRec.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField4"
                                sqlValue &= ",@CustomField4"

                                If detailRec.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", detailRec.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField5"
                                sqlValue &= ",@CustomField5"

                                If detailRec.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", detailRec.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField6"
                                sqlValue &= ",@CustomField6"

                                If detailRec.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", detailRec.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField7"
                                sqlValue &= ",@CustomField7"

                                If detailRec.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", detailRec.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField8"
                                sqlValue &= ",@CustomField8"

                                If detailRec.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", detailRec.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField9"
                                sqlValue &= ",@CustomField9"

                                If detailRec.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", detailRec.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField10"
                                sqlValue &= ",@CustomField10"

                                If detailRec.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", detailRec.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField11"
                                sqlValue &= ",@CustomField11"

                                If detailRec.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", detailRec.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField12"
                                sqlValue &= ",@CustomField12"

                                If detailRec.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", detailRec.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField13"
                                sqlValue &= ",@CustomField13"

                                If detailRec.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", detailRec.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField14"
                                sqlValue &= ",@CustomField14"

                                If detailRec.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", detailRec.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                sqlWhere &= ",CustomField15"
                                ' After the custom fields, only the two parent keys and SeqNum
                                ' remain, each of them optional.
                                sqlValue &= ",@CustomField15"

                                If detailRec.PARENT_IDKEY <> "" Then
                                    ' Both parent keys come from the group's own properties and
                                    ' are listed only when non-empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", detailRec.PARENT_IDKEY)
                                    sqlWhere &= ",PARENT_IDKEY"
                                    sqlValue &= ",@PARENT_IDKEY"
                                End If

                                If detailRec.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", detailRec.GroupPARENT_IDKEY)
                                    sqlWhere &= ",GroupPARENT_IDKEY"
                                    sqlValue &= ",@GroupPARENT_IDKEY"
                                End If

                                ' A group's SeqNum uses the same -1 rule as a line's: -1 leaves
                                ' the column out, and any other value is sent as text.
                                If detailRec.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", detailRec.SeqNum.ToString)
                                    sqlWhere &= ",SeqNum"
                                    sqlValue &= ",@SeqNum"
                                End If

                                ' A group with only TxnLineID and ItemGroupRef_ListID filled and
                                ' SeqNum -1 gives 17 columns: those two, then CustomField1 to
                                ' CustomField15.
                                sqlTemp &= sqlWhere & " ) VALUES ( " & sqlValue & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlTemp
                            End With
                            ' The group row is written before the lines it contains, and the
                            ' delete below sits between the two. A failure on the group row
                            ' therefore skips that group's lines as well as every later group of
                            ' this receipt.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                            ' Runs after the group row itself is inserted and before the lines
                            ' inside that group. It is keyed by the group's TxnLineID rather than
                            ' the receipt's TxnID. It runs even when the group has no lines.
                            DeleteChildGroupRecordFromDB("salesreceiptlineret", detailRec.TxnLineID)

                            'SalesReceiptLineRet inside of Group PopulateSQL 
                            For Each detailGroupRec In detailRec.salesReceiptLineRetList
                                ' Lines inside a group go into the same salesreceiptlineret table
                                ' as the plain lines, with the same column rules. No
                                ' ChildRecordEvent is raised for them, and cancellation is not
                                ' checked between them.
                                sqlWhere = ""
                                sqlValue = ""
                                ' Each group line starts a new statement. The group row and its
                                ' TxnLineID have already been written above.
                                sqlTemp = "INSERT INTO salesreceiptlineret ( "
                                ' Each line inside a group gets its own new command, just as plain
                                ' lines do.
                                commandSQL = New SqlClient.SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    ' Only the line's own TxnLineID is written. Nothing here
                                    ' copies the group's TxnLineID onto the line, so any link to
                                    ' the group has to be present already in the line's
                                    ' properties, such as GroupPARENT_IDKEY.
                                    If detailGroupRec.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", detailGroupRec.TxnLineID)
                                        sqlWhere &= "TxnLineID"
                                        sqlValue &= "@TxnLineID"
                                    End If

                                    If detailGroupRec.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", detailGroupRec.ItemRef_ListID)
                                        sqlWhere &= ",ItemRef_ListID"
                                        sqlValue &= ",@ItemRef_ListID"
                                    End If

                                    If detailGroupRec.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", detailGroupRec.ItemRef_FullName)
                                        sqlWhere &= ",ItemRef_FullName"
                                        sqlValue &= ",@ItemRef_FullName"
                                    End If

                                    If detailGroupRec.[Desc] <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", detailGroupRec.[Desc])
                                        sqlWhere &= ",[Desc]"
                                        sqlValue &= ",@FooDesc"
                                    End If

                                    If detailGroupRec.Quantity <> "" Then
                                        ' The Quantity of a line inside a group is separate from
                                        ' the group's own Quantity written above. Neither is
                                        ' derived from the other here.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(detailGroupRec.Quantity))
                                        sqlWhere &= ",Quantity"
                                        sqlValue &= ",@Quantity"
                                    End If

                                    If detailGroupRec.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", detailGroupRec.UnitOfMeasure)
                                        sqlWhere &= ",UnitOfMeasure"
                                        sqlValue &= ",@UnitOfMeasure"
                                    End If

                                    If detailGroupRec.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", detailGroupRec.OverrideUOMSetRef_ListID)
                                        sqlWhere &= ",OverrideUOMSetRef_ListID"
                                        sqlValue &= ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If detailGroupRec.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", detailGroupRec.OverrideUOMSetRef_FullName)
                                        sqlWhere &= ",OverrideUOMSetRef_FullName"
                                        sqlValue &= ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If detailGroupRec.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(detailGroupRec.Rate))
                                        sqlWhere &= ",Rate"
                                        sqlValue &= ",@Rate"
                                    End If

                                    If detailGroupRec.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(detailGroupRec.RatePercent))
                                        sqlWhere &= ",RatePercent"
                                        sqlValue &= ",@RatePercent"
                                    End If

                                    If detailGroupRec.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", detailGroupRec.ClassRef_ListID)
                                        sqlWhere &= ",ClassRef_ListID"
                                        sqlValue &= ",@ClassRef_ListID"
                                    End If

                                    If detailGroupRec.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", detailGroupRec.ClassRef_FullName)
                                        sqlWhere &= ",ClassRef_FullName"
                                        sqlValue &= ",@ClassRef_FullName"
                                    End If

                                    If detailGroupRec.Amount <> "" Then
                                        ' Amounts of lines inside a group are stored as given.
                                        ' This code does not add them up into the group's
                                        ' TotalAmount.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(detailGroupRec.Amount))
                                        sqlWhere &= ",Amount"
                                        sqlValue &= ",@Amount"
                                    End If

                                    If detailGroupRec.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(detailGroupRec.TaxAmount))
                                        sqlWhere &= ",TaxAmount"
                                        sqlValue &= ",@TaxAmount"
                                    End If

                                    If detailGroupRec.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", detailGroupRec.InvSiteRef_ListID)
                                        sqlWhere &= ",InvSiteRef_ListID"
                                        sqlValue &= ",@InvSiteRef_ListID"
                                    End If

                                    If detailGroupRec.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", detailGroupRec.InvSiteRef_FullName)
                                        sqlWhere &= ",InvSiteRef_FullName"
                                        sqlValue &= ",@InvSiteRef_FullName"
                                    End If

                                    If detailGroupRec.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", detailGroupRec.InvSiteLocRef_ListID)
                                        sqlWhere &= ",InvSiteLocRef_ListID"
                                        sqlValue &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If detailGroupRec.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", detailGroupRec.InvSiteLocRef_FullName)
                                        sqlWhere &= ",InvSiteLocRef_FullName"
                                        sqlValue &= ",@InvSiteLocRef_FullName"
                                    End If

                                    If detailGroupRec.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", detailGroupRec.SerialNumber)
                                        sqlWhere &= ",SerialNumber"
                                        sqlValue &= ",@SerialNumber"
                                    End If

                                    If detailGroupRec.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", detailGroupRec.LotNumber)
                                        sqlWhere &= ",LotNumber"
                                        sqlValue &= ",@LotNumber"
                                    End If

                                    If detailGroupRec.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(detailGroupRec.ServiceDate))
                                        sqlWhere &= ",ServiceDate"
                                        sqlValue &= ",@ServiceDate"
                                    End If

                                    If detailGroupRec.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", detailGroupRec.SalesTaxCodeRef_ListID)
                                        sqlWhere &= ",SalesTaxCodeRef_ListID"
                                        sqlValue &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If detailGroupRec.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", detailGroupRec.SalesTaxCodeRef_FullName)
                                        sqlWhere &= ",SalesTaxCodeRef_FullName"
                                        sqlValue &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If detailGroupRec.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", detailGroupRec.Other1)
                                        sqlWhere &= ",Other1"
                                        sqlValue &= ",@Other1"
                                    End If

                                    If detailGroupRec.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", detailGroupRec.Other2)
                                        sqlWhere &= ",Other2"
                                        sqlValue &= ",@Other2"
                                    End If


                                    If detailGroupRec.CCTII_CreditCardNumber <> "" Then
                                        ' Card columns appear on group lines too, with the same
                                        ' skip-when-empty rule and the same parsing as on plain
                                        ' lines.
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", detailGroupRec.CCTII_CreditCardNumber)
                                        sqlWhere &= ",CCTII_CreditCardNumber"
                                        sqlValue &= ",@CCTII_CreditCardNumber"
                                    End If

                                    If detailGroupRec.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(detailGroupRec.CCTII_ExpirationMonth))
                                        sqlWhere &= ",CCTII_ExpirationMonth"
                                        sqlValue &= ",@CCTII_ExpirationMonth"
                                    End If

                                    If detailGroupRec.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(detailGroupRec.CCTII_ExpirationYear))
                                        sqlWhere &= ",CCTII_ExpirationYear"
                                        sqlValue &= ",@CCTII_ExpirationYear"
                                    End If

                                    If detailGroupRec.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", detailGroupRec.CCTII_NameOnCard)
                                        sqlWhere &= ",CCTII_NameOnCard"
                                        sqlValue &= ",@CCTII_NameOnCard"
                                    End If

                                    If detailGroupRec.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", detailGroupRec.CCTII_CreditCardAddress)
                                        sqlWhere &= ",CCTII_CreditCardAddress"
                                        sqlValue &= ",@CCTII_CreditCardAddress"
                                    End If

                                    If detailGroupRec.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", detailGroupRec.CCTII_CreditCardPostalCode)
                                        sqlWhere &= ",CCTII_CreditCardPostalCode"
                                        sqlValue &= ",@CCTII_CreditCardPostalCode"
                                    End If

                                    If detailGroupRec.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", detailGroupRec.CCTII_CommercialCardCode)
                                        sqlWhere &= ",CCTII_CommercialCardCode"
                                        sqlValue &= ",@CCTII_CommercialCardCode"
                                    End If

                                    If detailGroupRec.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", detailGroupRec.CCTII_TransactionMode)
                                        sqlWhere &= ",CCTII_TransactionMode"
                                        sqlValue &= ",@CCTII_TransactionMode"
                                    End If

                                    If detailGroupRec.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", detailGroupRec.CCTII_CreditCardTxnType)
                                        sqlWhere &= ",CCTII_CreditCardTxnType"
                                        sqlValue &= ",@CCTII_CreditCardTxnType"
                                    End If

                                    If detailGroupRec.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(detailGroupRec.CCTRI_ResultCode))
                                        sqlWhere &= ",CCTRI_ResultCode"
                                        sqlValue &= ",@CCTRI_ResultCode"
                                    End If

                                    If detailGroupRec.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", detailGroupRec.CCTRI_ResultMessage)
                                        sqlWhere &= ",CCTRI_ResultMessage"
                                        sqlValue &= ",@CCTRI_ResultMessage"
                                    End If

                                    If detailGroupRec.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", detailGroupRec.CCTRI_CreditCardTransID)
                                        sqlWhere &= ",CCTRI_CreditCardTransID"
                                        sqlValue &= ",@CCTRI_CreditCardTransID"
                                    End If

                                    If detailGroupRec.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", detailGroupRec.CCTRI_MerchantAccountNumber)
                                        sqlWhere &= ",CCTRI_MerchantAccountNumber"
                                        sqlValue &= ",@CCTRI_MerchantAccountNumber"
                                    End If

                                    If detailGroupRec.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", detailGroupRec.CCTRI_AuthorizationCode)
                                        sqlWhere &= ",CCTRI_AuthorizationCode"
                                        sqlValue &= ",@CCTRI_AuthorizationCode"
                                    End If

                                    If detailGroupRec.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", detailGroupRec.CCTRI_AVSStreet)
                                        sqlWhere &= ",CCTRI_AVSStreet"
                                        sqlValue &= ",@CCTRI_AVSStreet"
                                    End If

                                    If detailGroupRec.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", detailGroupRec.CCTRI_AVSZip)
                                        sqlWhere &= ",CCTRI_AVSZip"
                                        sqlValue &= ",@CCTRI_AVSZip"
                                    End If

                                    If detailGroupRec.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", detailGroupRec.CCTRI_CardSecurityCodeMatch)
                                        sqlWhere &= ",CCTRI_CardSecurityCodeMatch"
                                        sqlValue &= ",@CCTRI_CardSecurityCodeMatch"
                                    End If

                                    If detailGroupRec.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", detailGroupRec.CCTRI_ReconBatchID)
                                        sqlWhere &= ",CCTRI_ReconBatchID"
                                        sqlValue &= ",@CCTRI_ReconBatchID"
                                    End If

                                    If detailGroupRec.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(detailGroupRec.CCTRI_PaymentGroupingCode))
                                        sqlWhere &= ",CCTRI_PaymentGroupingCode"
                                        sqlValue &= ",@CCTRI_PaymentGroupingCode"
                                    End If

                                    If detailGroupRec.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", detailGroupRec.CCTRI_PaymentStatus)
                                        sqlWhere &= ",CCTRI_PaymentStatus"
                                        sqlValue &= ",@CCTRI_PaymentStatus"
                                    End If

                                    If detailGroupRec.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(detailGroupRec.CCTRI_TxnAuthorizationTime))
                                        sqlWhere &= ",CCTRI_TxnAuthorizationTime"
                                        sqlValue &= ",@CCTRI_TxnAuthorizationTime"
                                    End If

                                    If detailGroupRec.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(detailGroupRec.CCTRI_TxnAuthorizationStamp))
                                        sqlWhere &= ",CCTRI_TxnAuthorizationStamp"
                                        sqlValue &= ",@CCTRI_TxnAuthorizationStamp"
                                    End If

                                    If detailGroupRec.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", detailGroupRec.CCTRI_ClientTransID)
                                        sqlWhere &= ",CCTRI_ClientTransID"
                                        sqlValue &= ",@CCTRI_ClientTransID"
                                    End If

                                    If detailGroupRec.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", detailGroupRec.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField1"
                                    sqlValue &= ",@CustomField1"

                                    If detailGroupRec.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", detailGroupRec.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField2"
                                    sqlValue &= ",@CustomField2"

                                    If detailGroupRec.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", detailGroupRec.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField3"
                                    sqlValue &= ",@CustomField3"

                                    If detailGroupRec.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", detailGroupRec.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField4"
                                    sqlValue &= ",@CustomField4"

                                    If detailGroupRec.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", detailGroupRec.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField5"
                                    sqlValue &= ",@CustomField5"

                                    If detailGroupRec.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", detailGroupRec.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField6"
                                    sqlValue &= ",@CustomField6"

                                    If detailGroupRec.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", detailGroupRec.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField7"
                                    sqlValue &= ",@CustomField7"

                                    If detailGroupRec.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", detailGroupRec.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField8"
                                    sqlValue &= ",@CustomField8"

                                    If detailGroupRec.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", detailGroupRec.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField9"
                                    sqlValue &= ",@CustomField9"

                                    If detailGroupRec.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", detailGroupRec.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField10"
                                    sqlValue &= ",@CustomField10"

                                    If detailGroupRec.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", detailGroupRec.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField11"
                                    sqlValue &= ",@CustomField11"

                                    If detailGroupRec.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", detailGroupRec.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField12"
                                    sqlValue &= ",@CustomField12"

                                    If detailGroupRec.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", detailGroupRec.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField13"
                                    sqlValue &= ",@CustomField13"

                                    If detailGroupRec.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", detailGroupRec.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField14"
                                    sqlValue &= ",@CustomField14"

                                    If detailGroupRec.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", detailGroupRec.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    sqlWhere &= ",CustomField15"
                                    ' As on plain lines, all fifteen custom columns are now part
                                    ' of the group line's statement.
                                    sqlValue &= ",@CustomField15"

                                    If detailGroupRec.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", detailGroupRec.PARENT_IDKEY)
                                        sqlWhere &= ",PARENT_IDKEY"
                                        sqlValue &= ",@PARENT_IDKEY"
                                    End If

                                    If detailGroupRec.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", detailGroupRec.GroupPARENT_IDKEY)
                                        sqlWhere &= ",GroupPARENT_IDKEY"
                                        ' GroupPARENT_IDKEY comes from the group line itself. It
                                        ' is not filled from the enclosing group's TxnLineID here.
                                        sqlValue &= ",@GroupPARENT_IDKEY"
                                    End If

                                    ' The same -1 rule as for plain lines: -1 leaves the column
                                    ' out, and any other value is sent as text.
                                    If detailGroupRec.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", detailGroupRec.SeqNum.ToString)
                                        sqlWhere &= ",SeqNum"
                                        sqlValue &= ",@SeqNum"
                                    End If

                                    ' Built the same way as a plain line, so the same 18-column
                                    ' example applies to a group line with only TxnLineID and
                                    ' Amount filled and SeqNum 3.
                                    sqlTemp &= sqlWhere & " ) VALUES ( " & sqlValue & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlTemp
                                End With
                                ' A failing group line stops the rest of this group's lines and
                                ' every later group of the receipt. The group row written above
                                ' stays in place.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next
                        Next
                        ' Raised only when every group of this receipt, and every line inside
                        ' those groups, was inserted without an exception.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops the rest of this receipt's groups and group lines. Rows
                        ' already inserted, and the deletes already made, stay as they are.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & rec.TxnID & ". " & sqlTemp & " " & ex.Message, gMyName, False)
                        ' The logged sqlTemp may be a group INSERT or a group-line INSERT,
                        ' whichever was being built when the failure happened.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
End Class
