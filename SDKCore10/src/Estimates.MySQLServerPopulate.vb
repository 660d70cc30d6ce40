Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports Enumerations
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports LSSchedulerServerController


Partial Public Class Estimates
    ''' <summary>
    ''' Writes a batch of estimates to MySQL in up to four passes over the same list. The first pass
    ''' writes the estimate rows themselves. Only when gSupportSubTablesPopulate is True do three
    ''' more passes follow, for linkedtxnret, estimatelineret and estimatelinegroupret, in that
    ''' order. Every estimate is handled inside its own Try, so a failing estimate is logged and the
    ''' loop moves on to the next one. This method never opens, closes or begins a transaction on
    ''' oConnMySQL, so the connection must already be open when it is called. A cancel seen in any
    ''' pass ends the whole method at once, and no later pass runs.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _estimateList As List(Of Estimate))
        ' Holds only the text of the COUNT lookup. It is assigned inside the existence check and
        ' read nowhere else, and no Catch below logs it. A failing lookup is therefore logged with
        ' sSQLString, which is empty at that point.
        Dim sSQLSelect As String = ""
        ' Holds the statement being built or just run. The estimate pass and all three child
        ' passes share this one variable, and every Catch logs whatever text it holds at the
        ' moment of the throw. How much of a statement appears in a log line depends on how far
        ' the build got before the failure.
        Dim sSQLString As String = ""
        ' sSQLFields and sSQLValues grow in lockstep for each INSERT. Every branch that adds a
        ' column name also adds the matching @placeholder, with the same comma rule, so the Nth
        ' column always lines up with the Nth value. An edit that appends to only one of the two
        ' lists shifts every later value onto the wrong column.
        Dim sSQLFields As String = ""
        ' Cleared only before an INSERT. The UPDATE path builds its SET list directly in
        ' sSQLString and never reads these two, so whatever they held from an earlier insert does
        ' not affect an update.
        Dim sSQLValues As String = ""
        ' Declared outside the loop and never reset per estimate. It starts at 0, so an estimate
        ' reached without the existence check below takes the insert branch, unless an earlier
        ' check in this call left a positive count behind. It is an Object because it holds the
        ' boxed result of ExecuteScalar; the "> 0" test below compares it late-bound.
        Dim rowCount As Object = 0
        ' The three totals are summed over the whole batch in the first pass and read only in the
        ' child passes, as the second argument of ChildRecordEvent. They stay at 0 when the list
        ' is empty or every estimate fails before its counts are added.
        Dim linkedTxnTotalCount As Long = 0, lineItemTotalCount As Long = 0, lineItemGroupTotalCount As Long = 0
        '-------------------------------------------------------------------------
        ' Main Table Insert/Update
        '-------------------------------------------------------------------------
        For Each item As Estimate In _estimateList
            ' A failure anywhere in this block, including a value that does not convert below,
            ' abandons the rest of this estimate. The estimate is counted in neither gRowsAdded
            ' nor gRowsUpdated, and its child counts are not added to the totals. The child passes
            ' still visit it.
            Try

                ' A cancel here ends the method before any child pass has run. Estimate rows
                ' already written earlier in this loop stay written, but none of their linked
                ' transactions, lines or groups are refreshed in this call.
                If gCancel = True Then
                    ' Raised before leaving, so a listener learns that the run stopped. gRowsAdded
                    ' and gRowsUpdated keep whatever values they had reached, and the RecordEvent
                    ' already sent for the last written estimate stays the last progress report.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside the Try without entering the Catch. A cancel is
                    ' therefore never logged as an error and never passed to NewError.
                    Exit Sub
                End If

                ' Cleared per estimate so that a failure in the existence check does not log the
                ' previous estimate's statement.
                sSQLString = ""
                ' The same status text is sent for every estimate, before any database call. A
                ' listener sees it even for an estimate that later fails, so this event alone does
                ' not show that a write happened.
                RaiseEvent StatusEvent("Sending to database: " & "Estimate")

                ' The COUNT query runs only when at least one of the three flags holds. VB's Or
                ' evaluates all three operands. When none holds, no lookup is made and the branch
                ' below follows whatever rowCount already held.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    'Does item exist in mysql database
                    sSQLSelect = "SELECT COUNT(*) FROM estimate WHERE TxnID = @TxnID"
                    '-------------------------------------------------------------------------
                    ' Update existing record rather than delete and insert new one
                    '-------------------------------------------------------------------------
                    commandMySQL = New MySqlCommand(sSQLSelect, oConnMySQL)
                    ' This is the same TxnID the UPDATE below uses in its WHERE clause. The
                    ' estimate is counted and updated by one key.
                    commandMySQL.Parameters.AddWithValue("@TxnID", item.TxnID)
                    ' COUNT(*) always returns a single row, so this is a count and never Nothing.
                    ' Any value above 0 sends the estimate to the update branch.
                    rowCount = commandMySQL.ExecuteScalar()
                End If

                '-------------------------------------------------------------------------
                ' Update Table 
                '-------------------------------------------------------------------------

                If rowCount > 0 Then

                    ' The row is matched by TxnID alone. If the count above found more than one
                    ' row with this TxnID, for example 2, this UPDATE rewrites both of them.
                    sSQLString = "UPDATE estimate Set "

                    ' Each UPDATE gets a fresh command, which replaces the reference to the one
                    ' used for the COUNT lookup. The COUNT's @TxnID parameter is not carried over,
                    ' so the UPDATE binds its own @TxnID at the end of the SET list.
                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        ' A newly created command starts with an empty collection, so this Clear
                        ' has nothing to remove. Each field below has exactly one AddWithValue per
                        ' branch, so no placeholder name is added twice to one command.
                        .Parameters.Clear()

                        ' This is the only SET entry written without a leading comma, and every
                        ' later entry starts with one. When TimeCreated is empty, the comma left
                        ' at the start of the list is removed before the WHERE is added.
                        If item.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current thread culture. A value
                            ' the culture cannot read throws a FormatException, and the whole
                            ' estimate is then skipped by the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                            ' Example: with TimeCreated and TimeModified both set, the text grows
                            ' from "UPDATE estimate Set TimeCreated=@TimeCreated" to
                            ' "...,TimeModified=@TimeModified". No stray comma follows Set, so the
                            ' Replace after the last field leaves the text unchanged.
                            sSQLString = sSQLString & "TimeCreated=@TimeCreated"
                        End If

                        ' Dates, numbers and booleans are only set when non-empty. An empty value
                        ' leaves the column holding whatever the row already had. The guard also
                        ' keeps the Convert calls away from an empty string, which they would
                        ' reject with a FormatException.
                        If item.TimeModified <> "" Then
                            ' The parsed DateTime, not the source text, is bound. The provider
                            ' sends a date value, so the column receives the parsed value and not
                            ' the original string.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                            ' Every entry after TimeCreated carries its own leading comma. This
                            ' only works because the Replace after the last field removes the
                            ' comma that is left directly after "Set " when TimeCreated was
                            ' skipped.
                            sSQLString = sSQLString & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is text, but it follows the keep-when-empty rule rather
                        ' than the NULL rule. An empty value leaves the stored EditSequence in
                        ' place.
                        If item.EditSequence <> "" Then
                            ' EditSequence is bound as the string it arrived as, with no parsing
                            ' or trimming.
                            .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                            sSQLString = sSQLString & ",EditSequence=@EditSequence"
                        End If

                        ' The emptiness test runs before Int32.Parse, so an empty TxnNumber never
                        ' reaches the parser and simply leaves the stored number in place.
                        If item.TxnNumber <> "" Then
                            ' Int32.Parse accepts only a plain integer. For example, "1024" gives
                            ' 1024. "1,024" throws a FormatException, and anything above
                            ' 2147483647 throws an OverflowException. Either exception skips the
                            ' estimate.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(item.TxnNumber))
                            ' The integer, not the text, is bound. Int32.Parse also allows white
                            ' space around the digits and a leading sign, so " 42 " gives 42 and
                            ' "-7" gives -7.
                            sSQLString = sSQLString & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference, address, memo and custom text fields are always written. An
                        ' empty value becomes SQL NULL, so a value cleared in the source is also
                        ' cleared in the stored row. In VB, Nothing <> "" is False, so a property
                        ' left as Nothing is treated exactly like an empty string.
                        If item.CustomerRef_ListID <> "" Then
                            ' A non-empty ListID is bound as the plain string. Nothing here checks
                            ' its format or whether it refers to an existing customer row.
                            .Parameters.AddWithValue("@CustomerRef_ListID", item.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the provider sends as SQL
                            ' NULL. Both branches bind the same parameter name, so the SET entry
                            ' appended after the If always has a value to refer to.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' Placed outside the If so that both branches bind @CustomerRef_ListID.
                        ' The placeholder therefore always has a value, either the text or DBNull.
                        sSQLString = sSQLString & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If item.CustomerRef_FullName <> "" Then
                            ' The FullName and the ListID of one reference are tested separately.
                            ' One can become NULL while the other is updated to a new value.
                            .Parameters.AddWithValue("@CustomerRef_FullName", item.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomerRef_FullName=@CustomerRef_FullName"

                        If item.ClassRef_ListID <> "" Then
                            ' This is the class reference on the estimate header. The line passes
                            ' below write their own ClassRef columns into estimatelineret from
                            ' each line's values.
                            .Parameters.AddWithValue("@ClassRef_ListID", item.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ClassRef_ListID=@ClassRef_ListID"

                        If item.ClassRef_FullName <> "" Then
                            ' The class full name is written on every update, either as the text
                            ' or as NULL.
                            .Parameters.AddWithValue("@ClassRef_FullName", item.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ClassRef_FullName=@ClassRef_FullName"

                        If item.TemplateRef_ListID <> "" Then
                            ' The template reference follows the same written-every-time,
                            ' NULL-when-empty rule as the customer and class references.
                            .Parameters.AddWithValue("@TemplateRef_ListID", item.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",TemplateRef_ListID=@TemplateRef_ListID"

                        If item.TemplateRef_FullName <> "" Then
                            ' The template full name is cleared to NULL when the source sends it
                            ' empty.
                            .Parameters.AddWithValue("@TemplateRef_FullName", item.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' Guarded like the other dates. An empty TxnDate keeps the stored date
                        ' instead of failing the parse.
                        If item.TxnDate <> "" Then
                            ' TxnDate is parsed with the current culture, like TimeCreated. An
                            ' unreadable date throws here, before ExecuteNonQuery is reached, so
                            ' none of this estimate's columns are changed in the table.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                            ' TxnDate keeps the comma-prefixed form because TimeCreated, not
                            ' TxnDate, is the entry that may open the SET list.
                            sSQLString = sSQLString & ",TxnDate=@TxnDate"
                        End If

                        If item.RefNumber <> "" Then
                            ' RefNumber stays text and is never parsed. Letters, dashes and
                            ' leading zeros are stored as given, for example "00042" stays
                            ' "00042".
                            .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",RefNumber=@RefNumber"

                        If item.BillAddress_Addr1 <> "" Then
                            ' The five bill address lines, city, state, postal code, country and
                            ' note each follow this rule. An address shortened in the source, for
                            ' example from three lines to two, has BillAddress_Addr3 set to NULL
                            ' instead of keeping the old third line.
                            .Parameters.AddWithValue("@BillAddress_Addr1", item.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Addr1=@BillAddress_Addr1"

                        If item.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", item.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Addr2=@BillAddress_Addr2"

                        If item.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", item.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Addr3=@BillAddress_Addr3"

                        If item.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", item.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Addr4=@BillAddress_Addr4"

                        If item.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", item.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Addr5=@BillAddress_Addr5"

                        If item.BillAddress_City <> "" Then
                            ' City is written on every update, NULL when empty, independently of
                            ' the other address parts.
                            .Parameters.AddWithValue("@BillAddress_City", item.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_City=@BillAddress_City"

                        If item.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", item.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_State=@BillAddress_State"

                        If item.BillAddress_PostalCode <> "" Then
                            ' The postal code is bound as text, so a code with leading zeros or
                            ' letters is stored exactly as received.
                            .Parameters.AddWithValue("@BillAddress_PostalCode", item.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        If item.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", item.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Country=@BillAddress_Country"

                        If item.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", item.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",BillAddress_Note=@BillAddress_Note"

                        If item.ShipAddress_Addr1 <> "" Then
                            ' The ship address block mirrors the bill address block field for
                            ' field. It uses its own columns and parameter names, so the two
                            ' addresses never overwrite each other.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", item.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If item.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", item.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If item.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", item.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If item.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", item.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If item.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", item.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If item.ShipAddress_City <> "" Then
                            ' The ship-to city becomes NULL when empty, like the bill-to city.
                            .Parameters.AddWithValue("@ShipAddress_City", item.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_City=@ShipAddress_City"

                        If item.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", item.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_State=@ShipAddress_State"

                        If item.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", item.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If item.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", item.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Country=@ShipAddress_Country"

                        If item.ShipAddress_Note <> "" Then
                            ' ShipAddress_Note closes the address fields. From here on, the list
                            ' switches between keep-when-empty fields (flags, dates, amounts) and
                            ' NULL-when-empty fields (references, text).
                            .Parameters.AddWithValue("@ShipAddress_Note", item.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ShipAddress_Note=@ShipAddress_Note"

                        ' Convert.ToBoolean accepts only "True" or "False", ignoring case and
                        ' surrounding spaces. "true" gives True; "1" or "yes" throw a
                        ' FormatException and skip the estimate.
                        If item.IsActive <> "" Then
                            ' The Boolean result is bound, not the text. "TRUE", " true " and
                            ' "True" therefore all store the same value.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(item.IsActive))
                            sSQLString = sSQLString & ",IsActive=@IsActive"
                        End If

                        If item.PONumber <> "" Then
                            ' PONumber is free text and is cleared to NULL when empty, so a
                            ' removed purchase-order number disappears from the stored row too.
                            .Parameters.AddWithValue("@PONumber", item.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",PONumber=@PONumber"

                        If item.TermsRef_ListID <> "" Then
                            ' The terms reference pair is written on every update, each half NULL
                            ' when empty.
                            .Parameters.AddWithValue("@TermsRef_ListID", item.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",TermsRef_ListID=@TermsRef_ListID"

                        If item.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", item.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",TermsRef_FullName=@TermsRef_FullName"

                        If item.DueDate <> "" Then
                            ' An empty DueDate leaves the stored due date unchanged. A non-empty
                            ' one must parse with the current culture, or the whole estimate is
                            ' skipped.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(item.DueDate))
                            sSQLString = sSQLString & ",DueDate=@DueDate"
                        End If

                        If item.SalesRepRef_ListID <> "" Then
                            ' The sales rep reference pair follows the NULL-when-empty rule.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", item.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        If item.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", item.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",SalesRepRef_FullName=@SalesRepRef_FullName"

                        If item.FOB <> "" Then
                            ' FOB is free text and follows the NULL-when-empty rule.
                            .Parameters.AddWithValue("@FOB", item.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",FOB=@FOB"

                        If item.Subtotal <> "" Then
                            ' Convert.ToDecimal reads the text with the current culture's decimal
                            ' and group separators. For example, "12.50" gives 12.5 only where "."
                            ' is the decimal separator. An empty value is not sent, so the stored
                            ' amount stays.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(item.Subtotal))
                            ' Example: where "." is the decimal separator and "," the group
                            ' separator, "1,024.50" is accepted as 1024.5, because
                            ' Convert.ToDecimal allows group separators. "1E3" throws, because
                            ' exponent notation is not allowed.
                            sSQLString = sSQLString & ",Subtotal=@Subtotal"
                        End If

                        If item.ItemSalesTaxRef_ListID <> "" Then
                            ' The sales tax item reference is written every time, while the
                            ' percentage and the tax total below are written only when present.
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", item.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If item.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", item.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        If item.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as the number it reads as. For example,
                            ' "7.5" becomes 7.5, and nothing here divides it by 100.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(item.SalesTaxPercentage))
                            sSQLString = sSQLString & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        If item.SalesTaxTotal <> "" Then
                            ' SalesTaxTotal keeps the stored value when the source sends it empty,
                            ' so a tax total never drops to NULL through this update.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(item.SalesTaxTotal))
                            sSQLString = sSQLString & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        If item.TotalAmount <> "" Then
                            ' TotalAmount is parsed on its own. Nothing here checks that it equals
                            ' Subtotal plus SalesTaxTotal.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(item.TotalAmount))
                            sSQLString = sSQLString & ",TotalAmount=@TotalAmount"
                        End If

                        If item.CurrencyRef_ListID <> "" Then
                            ' The currency reference pair is written on every update, each half
                            ' NULL when empty.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If item.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        ' An empty ExchangeRate leaves the stored rate unchanged rather than
                        ' setting it to NULL.
                        If item.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate))
                            sSQLString = sSQLString & ",ExchangeRate=@ExchangeRate"
                        End If

                        If item.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is taken as sent. It is not computed here
                            ' from TotalAmount and ExchangeRate.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(item.TotalAmountInHomeCurrency))
                            sSQLString = sSQLString & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' Unlike the numeric fields, an empty Memo clears the stored memo to NULL.
                        If item.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", item.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",Memo=@Memo"

                        If item.CustomerMsgRef_ListID <> "" Then
                            ' The customer message reference pair follows the NULL-when-empty
                            ' rule.
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", item.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        If item.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", item.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        If item.IsToBeEmailed <> "" Then
                            ' IsToBeEmailed follows the same Boolean parsing as IsActive and keeps
                            ' the stored value when empty.
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(item.IsToBeEmailed))
                            sSQLString = sSQLString & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If item.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded is bound as a Boolean. An unreadable value throws and
                            ' skips the estimate, like the other flags.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                            sSQLString = sSQLString & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' ExternalGUID is set only when present. An empty value never erases a
                        ' GUID already stored on the row.
                        If item.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a string. It is not parsed as a Guid, so
                            ' any non-empty text is accepted here.
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            sSQLString = sSQLString & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' The fifteen custom fields are always written, with NULL when empty. A
                        ' field emptied in the source is therefore emptied in the table as well.
                        If item.CustomField1 <> "" Then
                            ' CustomField1 to CustomField15 each bind a parameter named after
                            ' their own column, so the text and the parameters match one to one.
                            .Parameters.AddWithValue("@CustomField1", item.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField1=@CustomField1"

                        If item.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", item.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField2=@CustomField2"

                        If item.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", item.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField3=@CustomField3"

                        If item.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", item.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField4=@CustomField4"

                        If item.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", item.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField5=@CustomField5"

                        If item.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", item.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField6=@CustomField6"

                        If item.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", item.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField7=@CustomField7"

                        If item.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", item.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField8=@CustomField8"

                        If item.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", item.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField9=@CustomField9"

                        If item.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", item.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField10=@CustomField10"

                        If item.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", item.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField11=@CustomField11"

                        If item.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", item.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField12=@CustomField12"

                        If item.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", item.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField13=@CustomField13"

                        If item.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", item.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField14=@CustomField14"

                        If item.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", item.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sSQLString = sSQLString & ",CustomField15=@CustomField15"

                        ' UserData is only written when non-empty, so an estimate without UserData
                        ' keeps the value already stored.
                        If item.UserData <> "" Then
                            ' This branch tests only whether UserData is non-empty.
                            ' gSupportUserDataField is read only in the existence-check condition,
                            ' not here.
                            .Parameters.AddWithValue("@UserData", item.UserData)
                            sSQLString = sSQLString & ",UserData=@UserData"
                        End If
                        ' The exact text "UPDATE estimate Set ," appears only when TimeCreated was
                        ' empty. Example: "UPDATE estimate Set ,TimeModified=@TimeModified,..."
                        ' becomes "UPDATE estimate Set TimeModified=@TimeModified,...".
                        ' CustomerRef_ListID is always appended, so a field always follows Set.
                        sSQLString = sSQLString.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")

                        ' TxnID is bound last and used only in the WHERE clause, after the whole
                        ' SET list. Example: "UPDATE estimate Set
                        ' TimeCreated=@TimeCreated,...,CustomField15=@CustomField15 WHERE
                        ' TxnID=@TxnID".
                        If item.TxnID <> "" Then
                            ' TxnID is the last parameter added. With named placeholders, its
                            ' position in the collection does not matter, only its name.
                            .Parameters.AddWithValue("@TxnID", item.TxnID)
                            ' The leading space separates WHERE from the last SET entry, which is
                            ' CustomField15, or UserData when that was set.
                            sSQLString = sSQLString & " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is attached only after the text is built. oConnMySQL must
                        ' already be open, because nothing in this method opens it.
                        .Connection = oConnMySQL
                        ' A plain text command. The provider fills each @name in the text from the
                        ' Parameters collection, so no value is ever pasted into the SQL string.
                        .CommandType = CommandType.Text
                        ' The text is assigned after all parameters exist, so the text and the
                        ' parameter collection describe the same set of columns when
                        ' ExecuteNonQuery runs.
                        .CommandText = sSQLString

                    End With

                    ' The affected-row count is not read. gRowsUpdated goes up by one for any
                    ' update that runs without throwing, whatever number of rows it touched.
                    commandMySQL.ExecuteNonQuery()
                    ' Reached only after ExecuteNonQuery returns. A throw goes straight to the
                    ' Catch below.
                    commandMySQL.Dispose()
                    ' Incremented only after ExecuteNonQuery returns. A throw in the update leaves
                    ' the counter unchanged.
                    gRowsUpdated += 1

                Else
                    '-------------------------------------------------------------------------
                    ' Insert new record
                    '-------------------------------------------------------------------------

                    '-------------------------------------------------------------------------
                    ' Insert Table 
                    '-------------------------------------------------------------------------

                    sSQLFields = ""
                    ' Both lists start empty, so the first column added, TxnID, needs no leading
                    ' comma.
                    sSQLValues = ""
                    ' Only columns with a value are listed, so the column list and the VALUES list
                    ' always have the same length and order.
                    sSQLString = "INSERT INTO estimate ( "

                    ' The INSERT gets a new command, just as the UPDATE branch does.
                    commandMySQL = New MySqlCommand
                    With commandMySQL

                        ' Clearing a newly created command empties a collection that is already
                        ' empty. Each placeholder below is added at most once.
                        .Parameters.Clear()

                        ' TxnID is the only insert column written without a leading comma. The
                        ' column list is valid only when TxnID is non-empty; otherwise it begins
                        ' "( ,TimeCreated" and the insert throws into the Catch below.
                        If item.TxnID <> "" Then
                            ' The estimate's TxnID is stored as a column here. In the UPDATE
                            ' branch it serves only as the WHERE key.
                            .Parameters.AddWithValue("@TxnID", item.TxnID)
                            sSQLFields = sSQLFields & "TxnID"
                            ' The placeholder goes into sSQLValues in the same position as the
                            ' column name in sSQLFields.
                            sSQLValues = sSQLValues & "@TxnID"
                        End If

                        If item.TimeCreated <> "" Then
                            ' Dates, numbers and Booleans go through the same conversions as in
                            ' the UPDATE. An empty value leaves the column out of the list instead
                            ' of sending NULL.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                            sSQLFields = sSQLFields & ",TimeCreated"
                            sSQLValues = sSQLValues & ",@TimeCreated"
                        End If

                        If item.TimeModified <> "" Then
                            ' TimeModified is stored as the parsed DateTime, and is left out when
                            ' empty.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                            sSQLFields = sSQLFields & ",TimeModified"
                            sSQLValues = sSQLValues & ",@TimeModified"
                        End If

                        If item.EditSequence <> "" Then
                            ' EditSequence is inserted as text when present.
                            .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                            sSQLFields = sSQLFields & ",EditSequence"
                            sSQLValues = sSQLValues & ",@EditSequence"
                        End If

                        If item.TxnNumber <> "" Then
                            ' Int32.Parse follows the same rule as in the UPDATE. A
                            ' FormatException or OverflowException here means no row for this
                            ' estimate is inserted.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(item.TxnNumber))
                            sSQLFields = sSQLFields & ",TxnNumber"
                            sSQLValues = sSQLValues & ",@TxnNumber"
                        End If

                        ' Unlike the update branch, the insert omits an empty reference or text
                        ' field rather than writing NULL. The omitted column takes the table's
                        ' default. The same empty value therefore gives NULL on update, but the
                        ' default on insert.
                        If item.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", item.CustomerRef_ListID)
                            sSQLFields = sSQLFields & ",CustomerRef_ListID"
                            sSQLValues = sSQLValues & ",@CustomerRef_ListID"
                        End If

                        If item.CustomerRef_FullName <> "" Then
                            ' Each half of a reference pair is listed only when its own value is
                            ' non-empty, so a ListID can be stored without its FullName.
                            .Parameters.AddWithValue("@CustomerRef_FullName", item.CustomerRef_FullName)
                            sSQLFields = sSQLFields & ",CustomerRef_FullName"
                            sSQLValues = sSQLValues & ",@CustomerRef_FullName"
                        End If

                        If item.ClassRef_ListID <> "" Then
                            ' The class reference is inserted only when present.
                            .Parameters.AddWithValue("@ClassRef_ListID", item.ClassRef_ListID)
                            sSQLFields = sSQLFields & ",ClassRef_ListID"
                            sSQLValues = sSQLValues & ",@ClassRef_ListID"
                        End If

                        If item.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", item.ClassRef_FullName)
                            sSQLFields = sSQLFields & ",ClassRef_FullName"
                            sSQLValues = sSQLValues & ",@ClassRef_FullName"
                        End If

                        If item.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", item.TemplateRef_ListID)
                            sSQLFields = sSQLFields & ",TemplateRef_ListID"
                            sSQLValues = sSQLValues & ",@TemplateRef_ListID"
                        End If

                        If item.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", item.TemplateRef_FullName)
                            sSQLFields = sSQLFields & ",TemplateRef_FullName"
                            sSQLValues = sSQLValues & ",@TemplateRef_FullName"
                        End If

                        If item.TxnDate <> "" Then
                            ' TxnDate is parsed with the current culture and left out when empty.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                            sSQLFields = sSQLFields & ",TxnDate"
                            sSQLValues = sSQLValues & ",@TxnDate"
                        End If

                        If item.RefNumber <> "" Then
                            ' RefNumber is stored as text, and only when present.
                            .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                            sSQLFields = sSQLFields & ",RefNumber"
                            sSQLValues = sSQLValues & ",@RefNumber"
                        End If

                        If item.BillAddress_Addr1 <> "" Then
                            ' Address lines are listed only when present. An estimate with a
                            ' single bill address line sends just BillAddress_Addr1 of the five,
                            ' and the other four take the column default.
                            .Parameters.AddWithValue("@BillAddress_Addr1", item.BillAddress_Addr1)
                            sSQLFields = sSQLFields & ",BillAddress_Addr1"
                            sSQLValues = sSQLValues & ",@BillAddress_Addr1"
                        End If

                        If item.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", item.BillAddress_Addr2)
                            sSQLFields = sSQLFields & ",BillAddress_Addr2"
                            sSQLValues = sSQLValues & ",@BillAddress_Addr2"
                        End If

                        If item.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", item.BillAddress_Addr3)
                            sSQLFields = sSQLFields & ",BillAddress_Addr3"
                            sSQLValues = sSQLValues & ",@BillAddress_Addr3"
                        End If

                        If item.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", item.BillAddress_Addr4)
                            sSQLFields = sSQLFields & ",BillAddress_Addr4"
                            sSQLValues = sSQLValues & ",@BillAddress_Addr4"
                        End If

                        If item.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", item.BillAddress_Addr5)
                            sSQLFields = sSQLFields & ",BillAddress_Addr5"
                            sSQLValues = sSQLValues & ",@BillAddress_Addr5"
                        End If

                        If item.BillAddress_City <> "" Then
                            ' The bill-to city is listed only when present.
                            .Parameters.AddWithValue("@BillAddress_City", item.BillAddress_City)
                            sSQLFields = sSQLFields & ",BillAddress_City"
                            sSQLValues = sSQLValues & ",@BillAddress_City"
                        End If

                        If item.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", item.BillAddress_State)
                            sSQLFields = sSQLFields & ",BillAddress_State"
                            sSQLValues = sSQLValues & ",@BillAddress_State"
                        End If

                        If item.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", item.BillAddress_PostalCode)
                            sSQLFields = sSQLFields & ",BillAddress_PostalCode"
                            sSQLValues = sSQLValues & ",@BillAddress_PostalCode"
                        End If

                        If item.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", item.BillAddress_Country)
                            sSQLFields = sSQLFields & ",BillAddress_Country"
                            sSQLValues = sSQLValues & ",@BillAddress_Country"
                        End If

                        If item.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", item.BillAddress_Note)
                            sSQLFields = sSQLFields & ",BillAddress_Note"
                            sSQLValues = sSQLValues & ",@BillAddress_Note"
                        End If

                        If item.ShipAddress_Addr1 <> "" Then
                            ' The ship address columns follow the bill address rule, each listed
                            ' only when non-empty.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", item.ShipAddress_Addr1)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr1"
                            sSQLValues = sSQLValues & ",@ShipAddress_Addr1"
                        End If

                        If item.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", item.ShipAddress_Addr2)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr2"
                            sSQLValues = sSQLValues & ",@ShipAddress_Addr2"
                        End If

                        If item.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", item.ShipAddress_Addr3)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr3"
                            sSQLValues = sSQLValues & ",@ShipAddress_Addr3"
                        End If

                        If item.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", item.ShipAddress_Addr4)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr4"
                            sSQLValues = sSQLValues & ",@ShipAddress_Addr4"
                        End If

                        If item.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", item.ShipAddress_Addr5)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr5"
                            sSQLValues = sSQLValues & ",@ShipAddress_Addr5"
                        End If

                        If item.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", item.ShipAddress_City)
                            sSQLFields = sSQLFields & ",ShipAddress_City"
                            sSQLValues = sSQLValues & ",@ShipAddress_City"
                        End If

                        If item.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", item.ShipAddress_State)
                            sSQLFields = sSQLFields & ",ShipAddress_State"
                            sSQLValues = sSQLValues & ",@ShipAddress_State"
                        End If

                        If item.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", item.ShipAddress_PostalCode)
                            sSQLFields = sSQLFields & ",ShipAddress_PostalCode"
                            sSQLValues = sSQLValues & ",@ShipAddress_PostalCode"
                        End If

                        If item.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", item.ShipAddress_Country)
                            sSQLFields = sSQLFields & ",ShipAddress_Country"
                            sSQLValues = sSQLValues & ",@ShipAddress_Country"
                        End If

                        If item.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", item.ShipAddress_Note)
                            sSQLFields = sSQLFields & ",ShipAddress_Note"
                            sSQLValues = sSQLValues & ",@ShipAddress_Note"
                        End If

                        If item.IsActive <> "" Then
                            ' IsActive is stored as a Boolean when the text is "True" or "False"
                            ' in any case. An empty value leaves the column out.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(item.IsActive))
                            sSQLFields = sSQLFields & ",IsActive"
                            sSQLValues = sSQLValues & ",@IsActive"
                        End If

                        If item.PONumber <> "" Then
                            ' PONumber is listed only when present.
                            .Parameters.AddWithValue("@PONumber", item.PONumber)
                            sSQLFields = sSQLFields & ",PONumber"
                            sSQLValues = sSQLValues & ",@PONumber"
                        End If

                        If item.TermsRef_ListID <> "" Then
                            ' The terms reference pair is listed only when present.
                            .Parameters.AddWithValue("@TermsRef_ListID", item.TermsRef_ListID)
                            sSQLFields = sSQLFields & ",TermsRef_ListID"
                            sSQLValues = sSQLValues & ",@TermsRef_ListID"
                        End If

                        If item.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", item.TermsRef_FullName)
                            sSQLFields = sSQLFields & ",TermsRef_FullName"
                            sSQLValues = sSQLValues & ",@TermsRef_FullName"
                        End If

                        If item.DueDate <> "" Then
                            ' DueDate is parsed with the current culture and left out when empty.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(item.DueDate))
                            sSQLFields = sSQLFields & ",DueDate"
                            sSQLValues = sSQLValues & ",@DueDate"
                        End If

                        If item.SalesRepRef_ListID <> "" Then
                            ' The sales rep reference pair is listed only when present.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", item.SalesRepRef_ListID)
                            sSQLFields = sSQLFields & ",SalesRepRef_ListID"
                            sSQLValues = sSQLValues & ",@SalesRepRef_ListID"
                        End If

                        If item.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", item.SalesRepRef_FullName)
                            sSQLFields = sSQLFields & ",SalesRepRef_FullName"
                            sSQLValues = sSQLValues & ",@SalesRepRef_FullName"
                        End If

                        If item.FOB <> "" Then
                            ' FOB is inserted as text when present.
                            .Parameters.AddWithValue("@FOB", item.FOB)
                            sSQLFields = sSQLFields & ",FOB"
                            sSQLValues = sSQLValues & ",@FOB"
                        End If

                        If item.Subtotal <> "" Then
                            ' Amounts are bound as Decimal values. For example, "250" gives the
                            ' number 250, not the string "250".
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(item.Subtotal))
                            sSQLFields = sSQLFields & ",Subtotal"
                            sSQLValues = sSQLValues & ",@Subtotal"
                        End If

                        If item.ItemSalesTaxRef_ListID <> "" Then
                            ' The sales tax item reference pair is listed only when present.
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", item.ItemSalesTaxRef_ListID)
                            sSQLFields = sSQLFields & ",ItemSalesTaxRef_ListID"
                            sSQLValues = sSQLValues & ",@ItemSalesTaxRef_ListID"
                        End If

                        If item.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", item.ItemSalesTaxRef_FullName)
                            sSQLFields = sSQLFields & ",ItemSalesTaxRef_FullName"
                            sSQLValues = sSQLValues & ",@ItemSalesTaxRef_FullName"
                        End If

                        If item.SalesTaxPercentage <> "" Then
                            ' The percentage, the tax total and the total amount each leave their
                            ' column out when empty. A new row can therefore hold a total without
                            ' a subtotal.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(item.SalesTaxPercentage))
                            sSQLFields = sSQLFields & ",SalesTaxPercentage"
                            sSQLValues = sSQLValues & ",@SalesTaxPercentage"
                        End If

                        If item.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(item.SalesTaxTotal))
                            sSQLFields = sSQLFields & ",SalesTaxTotal"
                            sSQLValues = sSQLValues & ",@SalesTaxTotal"
                        End If

                        If item.TotalAmount <> "" Then
                            ' TotalAmount is inserted as sent. It is not recomputed from the other
                            ' amounts.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(item.TotalAmount))
                            sSQLFields = sSQLFields & ",TotalAmount"
                            sSQLValues = sSQLValues & ",@TotalAmount"
                        End If

                        If item.CurrencyRef_ListID <> "" Then
                            ' The currency reference pair is listed only when present.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                            sSQLFields = sSQLFields & ",CurrencyRef_ListID"
                            sSQLValues = sSQLValues & ",@CurrencyRef_ListID"
                        End If

                        If item.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                            sSQLFields = sSQLFields & ",CurrencyRef_FullName"
                            sSQLValues = sSQLValues & ",@CurrencyRef_FullName"
                        End If

                        If item.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed as Decimal, and left out when empty.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate))
                            sSQLFields = sSQLFields & ",ExchangeRate"
                            sSQLValues = sSQLValues & ",@ExchangeRate"
                        End If

                        If item.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is inserted as sent.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(item.TotalAmountInHomeCurrency))
                            sSQLFields = sSQLFields & ",TotalAmountInHomeCurrency"
                            sSQLValues = sSQLValues & ",@TotalAmountInHomeCurrency"
                        End If

                        If item.Memo <> "" Then
                            ' An empty Memo is left out of the insert, so the new row gets the
                            ' column default. For the same input, the UPDATE writes NULL.
                            .Parameters.AddWithValue("@Memo", item.Memo)
                            sSQLFields = sSQLFields & ",Memo"
                            sSQLValues = sSQLValues & ",@Memo"
                        End If

                        If item.CustomerMsgRef_ListID <> "" Then
                            ' The customer message reference pair is listed only when present.
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", item.CustomerMsgRef_ListID)
                            sSQLFields = sSQLFields & ",CustomerMsgRef_ListID"
                            sSQLValues = sSQLValues & ",@CustomerMsgRef_ListID"
                        End If

                        If item.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", item.CustomerMsgRef_FullName)
                            sSQLFields = sSQLFields & ",CustomerMsgRef_FullName"
                            sSQLValues = sSQLValues & ",@CustomerMsgRef_FullName"
                        End If

                        If item.IsToBeEmailed <> "" Then
                            ' IsToBeEmailed follows the same Boolean rule as IsActive.
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(item.IsToBeEmailed))
                            sSQLFields = sSQLFields & ",IsToBeEmailed"
                            sSQLValues = sSQLValues & ",@IsToBeEmailed"
                        End If

                        If item.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded is bound as a Boolean when present.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                            sSQLFields = sSQLFields & ",IsTaxIncluded"
                            sSQLValues = sSQLValues & ",@IsTaxIncluded"
                        End If

                        If item.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as text when present. It is not parsed as a
                            ' Guid.
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            sSQLFields = sSQLFields & ",ExternalGUID"
                            sSQLValues = sSQLValues & ",@ExternalGUID"
                        End If

                        ' CustSalesTaxCodeRef_ListID, CustSalesTaxCodeRef_FullName and Other are
                        ' written only by this insert. The update branch above does not set them,
                        ' so later syncs of the same estimate leave their first stored values
                        ' unchanged.
                        If item.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", item.CustSalesTaxCodeRef_ListID)
                            sSQLFields = sSQLFields & ",CustSalesTaxCodeRef_ListID"
                            sSQLValues = sSQLValues & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If item.CustSalesTaxCodeRef_FullName <> "" Then
                            ' The full name of the customer tax code is inserted only when
                            ' present.
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", item.CustSalesTaxCodeRef_FullName)
                            sSQLFields = sSQLFields & ",CustSalesTaxCodeRef_FullName"
                            sSQLValues = sSQLValues & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If item.Other <> "" Then
                            ' Other is plain text, stored as given.
                            .Parameters.AddWithValue("@Other", item.Other)
                            sSQLFields = sSQLFields & ",Other"
                            sSQLValues = sSQLValues & ",@Other"
                        End If

                        ' Custom fields are always listed in the insert, with an explicit NULL
                        ' when empty, instead of being left to the column default like the other
                        ' text fields.
                        If item.CustomField1 <> "" Then
                            ' The custom-field columns are listed in both branches. Every INSERT
                            ' therefore names these fifteen columns after the ones that had
                            ' values.
                            .Parameters.AddWithValue("@CustomField1", item.CustomField1)
                        Else
                            ' DBNull.Value makes the provider send SQL NULL for this column.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column name and its placeholder are appended after the If, so both
                        ' branches add them and the two lists stay aligned.
                        sSQLFields = sSQLFields & ",CustomField1"
                        sSQLValues = sSQLValues & ",@CustomField1"

                        If item.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", item.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField2"
                        sSQLValues = sSQLValues & ",@CustomField2"

                        If item.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", item.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField3"
                        sSQLValues = sSQLValues & ",@CustomField3"

                        If item.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", item.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField4"
                        sSQLValues = sSQLValues & ",@CustomField4"

                        If item.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", item.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField5"
                        sSQLValues = sSQLValues & ",@CustomField5"

                        If item.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", item.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField6"
                        sSQLValues = sSQLValues & ",@CustomField6"

                        If item.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", item.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField7"
                        sSQLValues = sSQLValues & ",@CustomField7"

                        If item.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", item.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField8"
                        sSQLValues = sSQLValues & ",@CustomField8"

                        If item.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", item.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField9"
                        sSQLValues = sSQLValues & ",@CustomField9"

                        If item.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", item.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField10"
                        sSQLValues = sSQLValues & ",@CustomField10"

                        If item.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", item.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField11"
                        sSQLValues = sSQLValues & ",@CustomField11"

                        If item.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", item.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField12"
                        sSQLValues = sSQLValues & ",@CustomField12"

                        If item.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", item.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField13"
                        sSQLValues = sSQLValues & ",@CustomField13"

                        If item.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", item.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField14"
                        sSQLValues = sSQLValues & ",@CustomField14"

                        If item.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", item.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sSQLFields = sSQLFields & ",CustomField15"
                        sSQLValues = sSQLValues & ",@CustomField15"

                        ' UserData is omitted when empty, so the new row gets the column default.
                        If item.UserData <> "" Then
                            ' UserData is the last column that can be appended, after the fifteen
                            ' custom fields.
                            .Parameters.AddWithValue("@UserData", item.UserData)
                            sSQLFields = sSQLFields & ",UserData"
                            sSQLValues = sSQLValues & ",@UserData"
                        End If

                        ' Example with only TxnID and TimeCreated set: "INSERT INTO estimate (
                        ' TxnID,TimeCreated ) VALUES ( @TxnID,@TimeCreated )". The custom fields
                        ' are always appended after them.
                        sSQLString = sSQLString & sSQLFields & " ) " & "VALUES ( " & sSQLValues & " )"

                        ' The connection is attached once the text is complete. Every statement in
                        ' this method runs on this same oConnMySQL.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLString

                    End With

                    ' Runs the INSERT. An error reported by the server, such as a duplicate key or
                    ' a value the column rejects, throws here, and the Catch logs the complete
                    ' INSERT text.
                    commandMySQL.ExecuteNonQuery()
                    ' Reached only when the insert succeeded.
                    commandMySQL.Dispose()
                    ' Counted only after a successful insert. Together with gRowsUpdated, it feeds
                    ' the RecordEvent below.
                    gRowsAdded += 1
                End If

                ' Raised only after a successful write. The first argument is gRowsAdded +
                ' gRowsUpdated; this method never resets those, so the sum includes any counts
                ' they held on entry.
                RaiseEvent RecordEvent((gRowsAdded + gRowsUpdated), gtotalRecord)
                ' Totals grow only for estimates whose main row was written. Each total is later
                ' passed as the denominator of ChildRecordEvent in its matching pass.
                linkedTxnTotalCount += item.linkedTxnList.Count
                ' Counts only the estimate's direct lines. Lines nested in groups are written in
                ' the group pass and are not part of this total.
                lineItemTotalCount += item.estimateLineRetList.Count
                ' Counts group rows only. Lines nested inside a group are not part of this total.
                lineItemGroupTotalCount += item.estimateLineGroupRetList.Count

            Catch ex As Exception
                ' sSQLString holds only what was built before the failure. A failure in the
                ' existence check logs an empty statement, because of the reset above. A failed
                ' conversion in the update logs the partial SET list. A failure anywhere before
                ' the insert text is assembled logs only "INSERT INTO estimate ( ". Parameter
                ' values are never included in the log.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & item.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                ' Runs after the log entry, and the loop then continues with the next estimate.
                ' One bad estimate never stops the batch.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try

        Next

        '-------------------------------------------------------------------------
        ' Child Tables Call Routines
        '-------------------------------------------------------------------------
        If gSupportSubTablesPopulate = True Then

            '-------------------------------------------------------------------------
            ' LinkedTxn
            '-------------------------------------------------------------------------
            For Each item As Estimate In _estimateList

                ' An estimate with an empty list is skipped entirely, so DeleteChildRecordFromDB
                ' is not called for it. Any linkedtxnret rows already stored for that estimate
                ' stay as they are. This pass runs for every estimate in the list, including any
                ' whose main row failed in the first pass.
                If item.linkedTxnList.Count > 0 Then

                    ' Each estimate's linked rows get their own Try. A failure ends only this
                    ' estimate's part of the pass, and the For Each carries on with the next
                    ' estimate.
                    Try

                        ' Checked before the delete below. A cancel therefore stops between
                        ' estimates and never between deleting this estimate's rows and inserting
                        ' their replacements.
                        If gCancel = True Then
                            ' The same cancel handling as in the first pass. CancelEvent is raised
                            ' before leaving.
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the line and group passes that would follow.
                            Exit Sub
                        End If

                        '-------------------------------------------------------------------------
                        'Delete all child rows for this estimate
                        '-------------------------------------------------------------------------
                        DeleteChildRecordFromDB("linkedtxnret", item.TxnID)
                        ' If an insert below throws, the Catch ends this estimate's part of the
                        ' pass. Lines after the failing one are not written, and this method does
                        ' not repeat or undo the delete above. ChildTableEvent("") is not raised
                        ' for this estimate in that case.
                        RaiseEvent ChildTableEvent("LinkedTxn")

                        ' The status is sent once per estimate that has linked transactions, right
                        ' after the table-name event.
                        RaiseEvent StatusEvent("Sending to database: " & "LinkedTxn")

                        ' Restarts at 0 for each estimate, while the total passed with it covers
                        ' the whole batch. Example: with 5 linked transactions across two
                        ' estimates, the first estimate reports 1 and 2 of 5.
                        Dim Index As Long = 0

                        ' Each element becomes one linkedtxnret row, inserted in list order.
                        For Each lineItem In item.linkedTxnList
                            ' Incremented before the event, so the first line reports 1, not 0.
                            Index += 1
                            ' Raised before the insert, so the reported index includes a line that
                            ' may still fail.
                            RaiseEvent ChildRecordEvent(Index, linkedTxnTotalCount)

                            ' Reset for every line, so nothing from the previous line's column
                            ' list carries over.
                            sSQLFields = ""
                            ' The placeholder list is reset together with the column list, keeping
                            ' the two aligned.
                            sSQLValues = ""
                            ' One INSERT per line, each on its own new command. A failing line
                            ' stops the lines after it for this estimate only.
                            sSQLString = "INSERT INTO linkedtxnret ( "

                            ' Each line gets a new command, so the previous line's parameters are
                            ' not reused.
                            commandMySQL = New MySqlCommand
                            With commandMySQL

                                .Parameters.Clear()

                                ' Same rule as the estimate insert: TxnID is the only column
                                ' without a leading comma, so it must be non-empty for the
                                ' statement to parse. This is the linked transaction's own ID, not
                                ' item.TxnID, which the delete above used.
                                If lineItem.TxnID <> "" Then
                                    ' The linked transaction's own ID becomes the first column and
                                    ' sets the comma pattern for the rest.
                                    .Parameters.AddWithValue("@TxnID", lineItem.TxnID)
                                    sSQLFields = sSQLFields & "TxnID"
                                    sSQLValues = sSQLValues & "@TxnID"
                                End If

                                If lineItem.TxnType <> "" Then
                                    ' TxnType is stored as text, as received.
                                    .Parameters.AddWithValue("@TxnType", lineItem.TxnType)
                                    sSQLFields = sSQLFields & ",TxnType"
                                    sSQLValues = sSQLValues & ",@TxnType"
                                End If

                                If lineItem.TxnDate <> "" Then
                                    ' The linked date is parsed with the current culture. An
                                    ' unreadable date ends this estimate's remaining linked rows.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(lineItem.TxnDate))
                                    sSQLFields = sSQLFields & ",TxnDate"
                                    sSQLValues = sSQLValues & ",@TxnDate"
                                End If

                                If lineItem.RefNumber <> "" Then
                                    ' RefNumber is kept as text.
                                    .Parameters.AddWithValue("@RefNumber", lineItem.RefNumber)
                                    sSQLFields = sSQLFields & ",RefNumber"
                                    sSQLValues = sSQLValues & ",@RefNumber"
                                End If

                                If lineItem.LinkType <> "" Then
                                    ' LinkType is stored as text.
                                    .Parameters.AddWithValue("@LinkType", lineItem.LinkType)
                                    sSQLFields = sSQLFields & ",LinkType"
                                    sSQLValues = sSQLValues & ",@LinkType"
                                End If

                                If lineItem.Amount <> "" Then
                                    ' Amount is parsed as Decimal, and a leading sign is accepted.
                                    ' For example, "-12.50" gives -12.5 where "." is the decimal
                                    ' separator.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lineItem.Amount))
                                    sSQLFields = sSQLFields & ",Amount"
                                    sSQLValues = sSQLValues & ",@Amount"
                                End If

                                If lineItem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the line as it is. This method
                                    ' does not fill it from item.TxnID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineItem.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a line with no sequence number, and the column is then
                                ' left out. Otherwise the number is sent as text; for example, 3
                                ' is bound as "3".
                                If lineItem.SeqNum <> -1 Then
                                    ' The string form is bound, so the provider sends text and the
                                    ' server converts it to the column's type.
                                    .Parameters.AddWithValue("@SeqNum", lineItem.SeqNum.ToString)
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",@SeqNum"
                                End If

                                ' Example: "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount )
                                ' VALUES ( @TxnID,@TxnType,@Amount )".
                                sSQLString = sSQLString & sSQLFields & " ) " & "VALUES ( " & sSQLValues & " )"

                                ' Runs on the same oConnMySQL as the estimate statements.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' The complete INSERT text is assigned after all the line's
                                ' parameters are bound.
                                .CommandText = sSQLString

                            End With

                            ' One statement per linked transaction.
                            commandMySQL.ExecuteNonQuery()
                            ' Each line's command is disposed once it has run, and a new one is
                            ' created for the next line.
                            commandMySQL.Dispose()

                        Next

                        ' Clears the child-table name once this estimate's lines are written. A
                        ' failure above skips this call.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Logs the failing estimate's TxnID together with the last statement
                        ' built, which may be a statement that had already run for an earlier
                        ' line.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & item.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                        ' The error is recorded under TableNameQB with the exception message, and
                        ' the outer loop then moves to the next estimate.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                End If

            Next

            '-------------------------------------------------------------------------
            ' EstimateLineRet
            '-------------------------------------------------------------------------
            For Each item As Estimate In _estimateList

                ' Same rule as the linked-transaction pass. An estimate without lines is skipped,
                ' and the estimatelineret rows already stored for it are neither deleted nor
                ' replaced.
                If item.estimateLineRetList.Count > 0 Then

                    ' A per-estimate Try, as in the linked-transaction pass. One estimate's
                    ' failure does not stop the lines of the estimates after it.
                    Try

                        ' Checked before the delete, so a cancel never leaves this estimate with
                        ' its lines deleted but not reinserted.
                        If gCancel = True Then
                            ' Raised before leaving, so the run ends without touching this
                            ' estimate's lines.
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the group pass.
                            Exit Sub
                        End If

                        '-------------------------------------------------------------------------
                        'Delete all child rows for this estimate
                        '-------------------------------------------------------------------------
                        DeleteChildRecordFromDB("estimatelineret", item.TxnID)
                        ' The table name is announced per estimate, once the delete above has
                        ' returned.
                        RaiseEvent ChildTableEvent("EstimateLineRet")

                        ' The status for this estimate's lines is sent after the table-name event.
                        RaiseEvent StatusEvent("Sending to database: " & "EstimateLineRet")

                        ' Per-estimate counter, paired below with a total that covers the whole
                        ' batch.
                        Dim Index As Long = 0

                        ' Each element becomes one estimatelineret row, inserted in list order.
                        For Each lineItem In item.estimateLineRetList
                            ' Index counts only the lines of the current estimate.
                            Index += 1
                            ' The total is the batch-wide line count until the first estimate in
                            ' this pass finishes; after that it is 0.
                            RaiseEvent ChildRecordEvent(Index, lineItemTotalCount)

                            sSQLFields = ""
                            sSQLValues = ""
                            ' The INSERT text is rebuilt from scratch for each line.
                            sSQLString = "INSERT INTO estimatelineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL

                                .Parameters.Clear()

                                ' TxnLineID is the only column without a leading comma, so an
                                ' empty TxnLineID yields "( ,ItemRef_ListID" and the insert
                                ' throws.
                                If lineItem.TxnLineID <> "" Then
                                    ' TxnLineID leads the column list, so it is the only entry
                                    ' without a comma.
                                    .Parameters.AddWithValue("@TxnLineID", lineItem.TxnLineID)
                                    sSQLFields = sSQLFields & "TxnLineID"
                                    sSQLValues = sSQLValues & "@TxnLineID"
                                End If

                                If lineItem.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lineItem.ItemRef_ListID)
                                    sSQLFields = sSQLFields & ",ItemRef_ListID"
                                    sSQLValues = sSQLValues & ",@ItemRef_ListID"
                                End If

                                If lineItem.ItemRef_FullName <> "" Then
                                    ' Each half of the item reference pair is listed only when
                                    ' present.
                                    .Parameters.AddWithValue("@ItemRef_FullName", lineItem.ItemRef_FullName)
                                    sSQLFields = sSQLFields & ",ItemRef_FullName"
                                    sSQLValues = sSQLValues & ",@ItemRef_FullName"
                                End If

                                If lineItem.Desc <> "" Then
                                    ' The item's Desc property is stored in the Description
                                    ' column, and the parameter is named after the column.
                                    .Parameters.AddWithValue("@Description", lineItem.Desc)
                                    sSQLFields = sSQLFields & ",Description"
                                    sSQLValues = sSQLValues & ",@Description"
                                End If

                                If lineItem.Quantity <> "" Then
                                    ' Quantity, Rate, Amount and the other numeric fields are
                                    ' parsed with the current culture. An unreadable value throws,
                                    ' and the Catch then ends this estimate's lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lineItem.Quantity))
                                    ' The column and its placeholder are appended together,
                                    ' keeping the lists aligned.
                                    sSQLFields = sSQLFields & ",Quantity"
                                    sSQLValues = sSQLValues & ",@Quantity"
                                End If

                                If lineItem.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", lineItem.UnitOfMeasure)
                                    sSQLFields = sSQLFields & ",UnitOfMeasure"
                                    sSQLValues = sSQLValues & ",@UnitOfMeasure"
                                End If

                                If lineItem.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override UOM set reference pair is listed only when
                                    ' present.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lineItem.OverrideUOMSetRef_ListID)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                    sSQLValues = sSQLValues & ",@OverrideUOMSetRef_ListID"
                                End If

                                If lineItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lineItem.OverrideUOMSetRef_FullName)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                    sSQLValues = sSQLValues & ",@OverrideUOMSetRef_FullName"
                                End If

                                If lineItem.Rate <> "" Then
                                    ' Rate is parsed as Decimal.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lineItem.Rate))
                                    sSQLFields = sSQLFields & ",Rate"
                                    sSQLValues = sSQLValues & ",@Rate"
                                End If

                                If lineItem.RatePercent <> "" Then
                                    ' Rate and RatePercent are independent. Each is sent when
                                    ' non-empty, and nothing here checks that only one of them is
                                    ' set.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(lineItem.RatePercent))
                                    sSQLFields = sSQLFields & ",RatePercent"
                                    sSQLValues = sSQLValues & ",@RatePercent"
                                End If

                                If lineItem.ClassRef_ListID <> "" Then
                                    ' This is the line-level class reference, separate from the
                                    ' estimate header's class.
                                    .Parameters.AddWithValue("@ClassRef_ListID", lineItem.ClassRef_ListID)
                                    sSQLFields = sSQLFields & ",ClassRef_ListID"
                                    sSQLValues = sSQLValues & ",@ClassRef_ListID"
                                End If

                                If lineItem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", lineItem.ClassRef_FullName)
                                    sSQLFields = sSQLFields & ",ClassRef_FullName"
                                    sSQLValues = sSQLValues & ",@ClassRef_FullName"
                                End If

                                If lineItem.Amount <> "" Then
                                    ' The line amount is parsed as Decimal. It is not recomputed
                                    ' from Quantity and Rate.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lineItem.Amount))
                                    sSQLFields = sSQLFields & ",Amount"
                                    sSQLValues = sSQLValues & ",@Amount"
                                End If

                                If lineItem.TaxAmount <> "" Then
                                    ' TaxAmount is parsed as Decimal and left out when empty.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(lineItem.TaxAmount))
                                    sSQLFields = sSQLFields & ",TaxAmount"
                                    sSQLValues = sSQLValues & ",@TaxAmount"
                                End If

                                If lineItem.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location references are each
                                    ' listed only when present.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", lineItem.InvSiteRef_ListID)
                                    sSQLFields = sSQLFields & ",InvSiteRef_ListID"
                                    sSQLValues = sSQLValues & ",@InvSiteRef_ListID"
                                End If

                                If lineItem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", lineItem.InvSiteRef_FullName)
                                    sSQLFields = sSQLFields & ",InvSiteRef_FullName"
                                    sSQLValues = sSQLValues & ",@InvSiteRef_FullName"
                                End If

                                If lineItem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineItem.InvSiteLocRef_ListID)
                                    sSQLFields = sSQLFields & ",InvSiteLocRef_ListID"
                                    sSQLValues = sSQLValues & ",@InvSiteLocRef_ListID"
                                End If

                                If lineItem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineItem.InvSiteLocRef_FullName)
                                    sSQLFields = sSQLFields & ",InvSiteLocRef_FullName"
                                    sSQLValues = sSQLValues & ",@InvSiteLocRef_FullName"
                                End If

                                If lineItem.SalesTaxCodeRef_ListID <> "" Then
                                    ' The sales tax code reference pair is listed only when
                                    ' present.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lineItem.SalesTaxCodeRef_ListID)
                                    sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                                    sSQLValues = sSQLValues & ",@SalesTaxCodeRef_ListID"
                                End If

                                If lineItem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lineItem.SalesTaxCodeRef_FullName)
                                    sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                                    sSQLValues = sSQLValues & ",@SalesTaxCodeRef_FullName"
                                End If

                                If lineItem.MarkupRate <> "" Then
                                    ' MarkupRate and MarkupRatePercent are parsed as Decimal, each
                                    ' left out when empty.
                                    .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(lineItem.MarkupRate))
                                    sSQLFields = sSQLFields & ",MarkupRate"
                                    sSQLValues = sSQLValues & ",@MarkupRate"
                                End If

                                If lineItem.MarkupRatePercent <> "" Then
                                    .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(lineItem.MarkupRatePercent))
                                    sSQLFields = sSQLFields & ",MarkupRatePercent"
                                    sSQLValues = sSQLValues & ",@MarkupRatePercent"
                                End If

                                If lineItem.Other1 <> "" Then
                                    ' Other1 and Other2 are text, stored as given.
                                    .Parameters.AddWithValue("@Other1", lineItem.Other1)
                                    sSQLFields = sSQLFields & ",Other1"
                                    sSQLValues = sSQLValues & ",@Other1"
                                End If

                                If lineItem.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", lineItem.Other2)
                                    sSQLFields = sSQLFields & ",Other2"
                                    sSQLValues = sSQLValues & ",@Other2"
                                End If

                                ' As in the estimate insert, the custom fields are always listed,
                                ' with NULL when empty.
                                If lineItem.CustomField1 <> "" Then
                                    ' The fifteen custom fields on each line always appear in the
                                    ' column list, bound as NULL when empty.
                                    .Parameters.AddWithValue("@CustomField1", lineItem.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField1"
                                sSQLValues = sSQLValues & ",@CustomField1"

                                If lineItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", lineItem.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField2"
                                sSQLValues = sSQLValues & ",@CustomField2"

                                If lineItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", lineItem.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField3"
                                sSQLValues = sSQLValues & ",@CustomField3"

                                If lineItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", lineItem.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField4"
                                sSQLValues = sSQLValues & ",@CustomField4"

                                If lineItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", lineItem.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField5"
                                sSQLValues = sSQLValues & ",@CustomField5"

                                If lineItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", lineItem.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField6"
                                sSQLValues = sSQLValues & ",@CustomField6"

                                If lineItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", lineItem.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField7"
                                sSQLValues = sSQLValues & ",@CustomField7"

                                If lineItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", lineItem.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField8"
                                sSQLValues = sSQLValues & ",@CustomField8"

                                If lineItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", lineItem.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField9"
                                sSQLValues = sSQLValues & ",@CustomField9"

                                If lineItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", lineItem.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField10"
                                sSQLValues = sSQLValues & ",@CustomField10"

                                If lineItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", lineItem.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField11"
                                sSQLValues = sSQLValues & ",@CustomField11"

                                If lineItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", lineItem.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField12"
                                sSQLValues = sSQLValues & ",@CustomField12"

                                If lineItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", lineItem.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField13"
                                sSQLValues = sSQLValues & ",@CustomField13"

                                If lineItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", lineItem.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField14"
                                sSQLValues = sSQLValues & ",@CustomField14"

                                If lineItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", lineItem.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField15"
                                sSQLValues = sSQLValues & ",@CustomField15"

                                If lineItem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the line as received.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineItem.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                End If

                                ' Left out when empty, so a line outside any group gets the column
                                ' default for GroupPARENT_IDKEY.
                                If lineItem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", lineItem.GroupPARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",@GroupPARENT_IDKEY"
                                End If

                                ' -1 means no sequence number, and the column is then omitted.
                                If lineItem.SeqNum <> -1 Then
                                    ' SeqNum is bound as a string, as in the linked rows.
                                    .Parameters.AddWithValue("@SeqNum", lineItem.SeqNum.ToString)
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",@SeqNum"
                                End If

                                ' Example: "INSERT INTO estimatelineret (
                                ' TxnLineID,ItemRef_ListID,CustomField1,... ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@CustomField1,... )".
                                sSQLString = sSQLString & sSQLFields & " ) " & "VALUES ( " & sSQLValues & " )"

                                ' Runs on the same oConnMySQL as the other statements.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLString

                            End With

                            ' A throw here leaves this estimate's earlier lines written and skips
                            ' the rest of its lines.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        ' Clears the child-table name once all of this estimate's lines are
                        ' written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log names the estimate's TxnID, not the failing line's TxnLineID.
                        ' The INSERT text in sSQLString is what identifies the line.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & item.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                        ' The error is recorded, and the loop continues with the next estimate.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                End If

            Next

            '-------------------------------------------------------------------------
            ' EstimateLineGroupRet
            '-------------------------------------------------------------------------
            For Each item As Estimate In _estimateList
                ' This pass runs after the EstimateLineRet pass has already replaced the
                ' estimate's own lines. Lines belonging to a group are also written into
                ' estimatelineret here. They are removed and re-added per group, keyed by the
                ' group's TxnLineID, rather than per estimate.
                If item.estimateLineGroupRetList.Count > 0 Then

                    ' One Try covers an estimate's group rows and all their nested lines together.
                    ' A failure in any of them ends the estimate's remaining groups.
                    Try

                        ' Checked only for estimates that have groups, and always before their
                        ' delete.
                        If gCancel = True Then
                            ' The cancel check runs once per estimate, before its groups are
                            ' touched.
                            RaiseEvent CancelEvent()
                            ' Leaving here ends the method, because this is the last pass.
                            Exit Sub
                        End If

                        '-------------------------------------------------------------------------
                        'Delete all child rows for this estimate
                        '-------------------------------------------------------------------------
                        DeleteChildRecordFromDB("estimatelinegroupret", item.TxnID)
                        ' Group rows and their nested lines are written under this table name. The
                        ' nested lines raise no events of their own.
                        RaiseEvent ChildTableEvent("EstimateLineGroupRet")

                        ' The status for this estimate's groups is sent once, after the table-name
                        ' event.
                        RaiseEvent StatusEvent("Sending to database: " & "EstimateLineGroupRet")

                        ' Counts groups, not nested lines.
                        Dim Index As Long = 0

                        ' Each group produces one estimatelinegroupret row, followed by its nested
                        ' lines.
                        For Each lineItem In item.estimateLineGroupRetList
                            Index += 1
                            ' The total is lineItemGroupTotalCount, which counts groups only, so
                            ' the index and the total measure the same thing.
                            RaiseEvent ChildRecordEvent(Index, lineItemGroupTotalCount)

                            sSQLFields = ""
                            sSQLValues = ""
                            ' The INSERT text is rebuilt for each group.
                            sSQLString = "INSERT INTO estimatelinegroupret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL

                                .Parameters.Clear()

                                ' Must be non-empty for the column list to parse. The same
                                ' TxnLineID is used below to remove and re-add this group's own
                                ' lines.
                                If lineItem.TxnLineID <> "" Then
                                    ' The group's TxnLineID leads the column list.
                                    .Parameters.AddWithValue("@TxnLineID", lineItem.TxnLineID)
                                    sSQLFields = sSQLFields & "TxnLineID"
                                    sSQLValues = sSQLValues & "@TxnLineID"
                                End If

                                If lineItem.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference pair is listed only when present.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", lineItem.ItemGroupRef_ListID)
                                    sSQLFields = sSQLFields & ",ItemGroupRef_ListID"
                                    sSQLValues = sSQLValues & ",@ItemGroupRef_ListID"
                                End If

                                If lineItem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", lineItem.ItemGroupRef_FullName)
                                    sSQLFields = sSQLFields & ",ItemGroupRef_FullName"
                                    sSQLValues = sSQLValues & ",@ItemGroupRef_FullName"
                                End If

                                If lineItem.Desc <> "" Then
                                    ' The group's Desc goes into the Description column, just as
                                    ' with plain lines.
                                    .Parameters.AddWithValue("@Description", lineItem.Desc)
                                    sSQLFields = sSQLFields & ",Description"
                                    sSQLValues = sSQLValues & ",@Description"
                                End If

                                If lineItem.Quantity <> "" Then
                                    ' The group quantity is parsed as Decimal.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lineItem.Quantity))
                                    sSQLFields = sSQLFields & ",Quantity"
                                    sSQLValues = sSQLValues & ",@Quantity"
                                End If

                                If lineItem.UnitOfMeasure <> "" Then
                                    ' The group's UnitOfMeasure is stored as text when present.
                                    .Parameters.AddWithValue("@UnitOfMeasure", lineItem.UnitOfMeasure)
                                    sSQLFields = sSQLFields & ",UnitOfMeasure"
                                    sSQLValues = sSQLValues & ",@UnitOfMeasure"
                                End If

                                If lineItem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lineItem.OverrideUOMSetRef_ListID)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                    sSQLValues = sSQLValues & ",@OverrideUOMSetRef_ListID"
                                End If

                                If lineItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lineItem.OverrideUOMSetRef_FullName)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                    sSQLValues = sSQLValues & ",@OverrideUOMSetRef_FullName"
                                End If

                                If lineItem.IsPrintItemsInGroup <> "" Then
                                    ' Parsed like the other booleans. Only "True" or "False" are
                                    ' accepted, and anything else throws and ends this estimate's
                                    ' groups.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(lineItem.IsPrintItemsInGroup))
                                    sSQLFields = sSQLFields & ",IsPrintItemsInGroup"
                                    sSQLValues = sSQLValues & ",@IsPrintItemsInGroup"
                                End If

                                If lineItem.TotalAmount <> "" Then
                                    ' The group's TotalAmount is parsed as Decimal. It is not
                                    ' recomputed from its lines here.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(lineItem.TotalAmount))
                                    sSQLFields = sSQLFields & ",TotalAmount"
                                    sSQLValues = sSQLValues & ",@TotalAmount"
                                End If

                                If lineItem.CustomField1 <> "" Then
                                    ' The group's fifteen custom fields are always listed, bound
                                    ' as NULL when empty.
                                    .Parameters.AddWithValue("@CustomField1", lineItem.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField1"
                                sSQLValues = sSQLValues & ",@CustomField1"

                                If lineItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", lineItem.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField2"
                                sSQLValues = sSQLValues & ",@CustomField2"

                                If lineItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", lineItem.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField3"
                                sSQLValues = sSQLValues & ",@CustomField3"

                                If lineItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", lineItem.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField4"
                                sSQLValues = sSQLValues & ",@CustomField4"

                                If lineItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", lineItem.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField5"
                                sSQLValues = sSQLValues & ",@CustomField5"

                                If lineItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", lineItem.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField6"
                                sSQLValues = sSQLValues & ",@CustomField6"

                                If lineItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", lineItem.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField7"
                                sSQLValues = sSQLValues & ",@CustomField7"

                                If lineItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", lineItem.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField8"
                                sSQLValues = sSQLValues & ",@CustomField8"

                                If lineItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", lineItem.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField9"
                                sSQLValues = sSQLValues & ",@CustomField9"

                                If lineItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", lineItem.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField10"
                                sSQLValues = sSQLValues & ",@CustomField10"

                                If lineItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", lineItem.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField11"
                                sSQLValues = sSQLValues & ",@CustomField11"

                                If lineItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", lineItem.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField12"
                                sSQLValues = sSQLValues & ",@CustomField12"

                                If lineItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", lineItem.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField13"
                                sSQLValues = sSQLValues & ",@CustomField13"

                                If lineItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", lineItem.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField14"
                                sSQLValues = sSQLValues & ",@CustomField14"

                                If lineItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", lineItem.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                sSQLFields = sSQLFields & ",CustomField15"
                                sSQLValues = sSQLValues & ",@CustomField15"

                                If lineItem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the group as received.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineItem.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                End If

                                If lineItem.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is left out of the list when empty.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", lineItem.GroupPARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",@GroupPARENT_IDKEY"
                                End If

                                If lineItem.SeqNum <> -1 Then
                                    ' SeqNum is bound as a string.
                                    .Parameters.AddWithValue("@SeqNum", lineItem.SeqNum.ToString)
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",@SeqNum"
                                End If

                                ' Example: "INSERT INTO estimatelinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,CustomField1,... ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@CustomField1,... )".
                                sSQLString = sSQLString & sSQLFields & " ) " & "VALUES ( " & sSQLValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLString

                            End With

                            ' The group row is written before its lines are replaced. If this
                            ' throws, neither the line removal nor the nested inserts run for this
                            ' group.
                            commandMySQL.ExecuteNonQuery()
                            ' After the group row is in place, the group's own lines are removed
                            ' by its TxnLineID and inserted again. This runs for every group, even
                            ' one with no lines, so such a group's earlier lines are removed and
                            ' nothing replaces them.
                            commandMySQL.Dispose()

                            'Now delete child lines of group
                            DeleteChildGroupRecordFromDB("estimatelineret", lineItem.TxnLineID)

                            'Add new child lines
                            For Each lineItemLine In lineItem.estimateLineRetList
                                ' Reset for every nested line, just as for plain lines.
                                sSQLFields = ""
                                ' The placeholder list is reset together with the column list.
                                sSQLValues = ""
                                ' The nested lines go into estimatelineret, the same table and the
                                ' same column layout as the plain lines in the pass above.
                                sSQLString = "INSERT INTO estimatelineret ( "

                                ' Each nested line gets a new command.
                                commandMySQL = New MySqlCommand
                                With commandMySQL

                                    .Parameters.Clear()

                                    ' Same rule as elsewhere: the first listed column has no
                                    ' leading comma, so an empty TxnLineID makes this insert
                                    ' throw.
                                    If lineItemLine.TxnLineID <> "" Then
                                        ' The nested line's own TxnLineID leads the column list.
                                        ' The group's TxnLineID is used only in the removal call
                                        ' before this loop.
                                        .Parameters.AddWithValue("@TxnLineID", lineItemLine.TxnLineID)
                                        sSQLFields = sSQLFields & "TxnLineID"
                                        sSQLValues = sSQLValues & "@TxnLineID"
                                    End If

                                    If lineItemLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", lineItemLine.ItemRef_ListID)
                                        sSQLFields = sSQLFields & ",ItemRef_ListID"
                                        sSQLValues = sSQLValues & ",@ItemRef_ListID"
                                    End If

                                    If lineItemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", lineItemLine.ItemRef_FullName)
                                        sSQLFields = sSQLFields & ",ItemRef_FullName"
                                        sSQLValues = sSQLValues & ",@ItemRef_FullName"
                                    End If

                                    If lineItemLine.Desc <> "" Then
                                        ' Desc goes into the Description column, as with plain
                                        ' lines.
                                        .Parameters.AddWithValue("@Description", lineItemLine.Desc)
                                        sSQLFields = sSQLFields & ",Description"
                                        sSQLValues = sSQLValues & ",@Description"
                                    End If

                                    If lineItemLine.Quantity <> "" Then
                                        ' The nested line's quantity is parsed as Decimal.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lineItemLine.Quantity))
                                        sSQLFields = sSQLFields & ",Quantity"
                                        sSQLValues = sSQLValues & ",@Quantity"
                                    End If

                                    If lineItemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", lineItemLine.UnitOfMeasure)
                                        sSQLFields = sSQLFields & ",UnitOfMeasure"
                                        sSQLValues = sSQLValues & ",@UnitOfMeasure"
                                    End If

                                    If lineItemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lineItemLine.OverrideUOMSetRef_ListID)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                        sSQLValues = sSQLValues & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If lineItemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lineItemLine.OverrideUOMSetRef_FullName)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                        sSQLValues = sSQLValues & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If lineItemLine.Rate <> "" Then
                                        ' The nested line's Rate is parsed as Decimal.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lineItemLine.Rate))
                                        sSQLFields = sSQLFields & ",Rate"
                                        sSQLValues = sSQLValues & ",@Rate"
                                    End If

                                    If lineItemLine.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(lineItemLine.RatePercent))
                                        sSQLFields = sSQLFields & ",RatePercent"
                                        sSQLValues = sSQLValues & ",@RatePercent"
                                    End If

                                    If lineItemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", lineItemLine.ClassRef_ListID)
                                        sSQLFields = sSQLFields & ",ClassRef_ListID"
                                        sSQLValues = sSQLValues & ",@ClassRef_ListID"
                                    End If

                                    If lineItemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", lineItemLine.ClassRef_FullName)
                                        sSQLFields = sSQLFields & ",ClassRef_FullName"
                                        sSQLValues = sSQLValues & ",@ClassRef_FullName"
                                    End If

                                    If lineItemLine.Amount <> "" Then
                                        ' The nested line's amount is parsed as Decimal and left
                                        ' out when empty.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lineItemLine.Amount))
                                        sSQLFields = sSQLFields & ",Amount"
                                        sSQLValues = sSQLValues & ",@Amount"
                                    End If

                                    If lineItemLine.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(lineItemLine.TaxAmount))
                                        sSQLFields = sSQLFields & ",TaxAmount"
                                        sSQLValues = sSQLValues & ",@TaxAmount"
                                    End If

                                    If lineItemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", lineItemLine.InvSiteRef_ListID)
                                        sSQLFields = sSQLFields & ",InvSiteRef_ListID"
                                        sSQLValues = sSQLValues & ",@InvSiteRef_ListID"
                                    End If

                                    If lineItemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", lineItemLine.InvSiteRef_FullName)
                                        sSQLFields = sSQLFields & ",InvSiteRef_FullName"
                                        sSQLValues = sSQLValues & ",@InvSiteRef_FullName"
                                    End If

                                    If lineItemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineItemLine.InvSiteLocRef_ListID)
                                        sSQLFields = sSQLFields & ",InvSiteLocRef_ListID"
                                        sSQLValues = sSQLValues & ",@InvSiteLocRef_ListID"
                                    End If

                                    If lineItemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineItemLine.InvSiteLocRef_FullName)
                                        sSQLFields = sSQLFields & ",InvSiteLocRef_FullName"
                                        sSQLValues = sSQLValues & ",@InvSiteLocRef_FullName"
                                    End If

                                    If lineItemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lineItemLine.SalesTaxCodeRef_ListID)
                                        sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                                        sSQLValues = sSQLValues & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If lineItemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lineItemLine.SalesTaxCodeRef_FullName)
                                        sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                                        sSQLValues = sSQLValues & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If lineItemLine.MarkupRate <> "" Then
                                        .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(lineItemLine.MarkupRate))
                                        sSQLFields = sSQLFields & ",MarkupRate"
                                        sSQLValues = sSQLValues & ",@MarkupRate"
                                    End If

                                    If lineItemLine.MarkupRatePercent <> "" Then
                                        .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(lineItemLine.MarkupRatePercent))
                                        sSQLFields = sSQLFields & ",MarkupRatePercent"
                                        sSQLValues = sSQLValues & ",@MarkupRatePercent"
                                    End If

                                    If lineItemLine.Other1 <> "" Then
                                        ' Other1 and Other2 are text, stored as given.
                                        .Parameters.AddWithValue("@Other1", lineItemLine.Other1)
                                        sSQLFields = sSQLFields & ",Other1"
                                        sSQLValues = sSQLValues & ",@Other1"
                                    End If

                                    If lineItemLine.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", lineItemLine.Other2)
                                        sSQLFields = sSQLFields & ",Other2"
                                        sSQLValues = sSQLValues & ",@Other2"
                                    End If

                                    If lineItemLine.CustomField1 <> "" Then
                                        ' The nested line's custom fields are always listed, bound
                                        ' as NULL when empty.
                                        .Parameters.AddWithValue("@CustomField1", lineItemLine.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField1"
                                    sSQLValues = sSQLValues & ",@CustomField1"

                                    If lineItemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", lineItemLine.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField2"
                                    sSQLValues = sSQLValues & ",@CustomField2"

                                    If lineItemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", lineItemLine.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField3"
                                    sSQLValues = sSQLValues & ",@CustomField3"

                                    If lineItemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", lineItemLine.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField4"
                                    sSQLValues = sSQLValues & ",@CustomField4"

                                    If lineItemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", lineItemLine.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField5"
                                    sSQLValues = sSQLValues & ",@CustomField5"

                                    If lineItemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", lineItemLine.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField6"
                                    sSQLValues = sSQLValues & ",@CustomField6"

                                    If lineItemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", lineItemLine.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField7"
                                    sSQLValues = sSQLValues & ",@CustomField7"

                                    If lineItemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", lineItemLine.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField8"
                                    sSQLValues = sSQLValues & ",@CustomField8"

                                    If lineItemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", lineItemLine.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField9"
                                    sSQLValues = sSQLValues & ",@CustomField9"

                                    If lineItemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", lineItemLine.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField10"
                                    sSQLValues = sSQLValues & ",@CustomField10"

                                    If lineItemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", lineItemLine.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField11"
                                    sSQLValues = sSQLValues & ",@CustomField11"

                                    If lineItemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", lineItemLine.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField12"
                                    sSQLValues = sSQLValues & ",@CustomField12"

                                    If lineItemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", lineItemLine.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField13"
                                    sSQLValues = sSQLValues & ",@CustomField13"

                                    If lineItemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", lineItemLine.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField14"
                                    sSQLValues = sSQLValues & ",@CustomField14"

                                    If lineItemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", lineItemLine.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    sSQLFields = sSQLFields & ",CustomField15"
                                    sSQLValues = sSQLValues & ",@CustomField15"

                                    If lineItemLine.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY is copied from the nested line.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", lineItemLine.PARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@PARENT_IDKEY"
                                    End If

                                    If lineItemLine.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY comes from the nested line itself.
                                        ' This method does not set it from the group's TxnLineID.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", lineItemLine.GroupPARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",@GroupPARENT_IDKEY"
                                    End If

                                    If lineItemLine.SeqNum <> -1 Then
                                        ' SeqNum is bound as a string.
                                        .Parameters.AddWithValue("@SeqNum", lineItemLine.SeqNum.ToString)
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sSQLValues = sSQLValues & ",@SeqNum"
                                    End If

                                    ' The same column layout as the plain-line INSERT into
                                    ' estimatelineret.
                                    sSQLString = sSQLString & sSQLFields & " ) " & "VALUES ( " & sSQLValues & " )"

                                    ' Runs on the same oConnMySQL as every other statement.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLString

                                End With

                                ' A failure here also aborts the remaining groups of this
                                ' estimate. The group row itself has already been inserted.
                                commandMySQL.ExecuteNonQuery()
                                ' Each nested line's command is disposed once it has run.
                                commandMySQL.Dispose()

                            Next

                        Next

                        ' Not raised when a group or one of its lines failed above.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged statement is the last one built. That may be a nested line
                        ' insert rather than the group insert that failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & item.TxnID & ". " & sSQLString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try

                End If

            Next

        End If

    End Sub

End Class
