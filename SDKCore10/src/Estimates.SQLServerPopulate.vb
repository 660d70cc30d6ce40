Partial Public Class Estimates
    ''' <summary>
    ''' Writes each estimate header to the estimate table. When child-table support is on, it then
    ''' replaces the estimate's linked transactions, lines and line groups. All headers are written
    ''' before any child row. A failure on one estimate, or on one estimate's child set, is logged
    ''' and the loop continues; only cancellation ends the routine early.
    ''' </summary>
    Private Sub SQLServerPopulate(_estimateList As List(Of Estimate))
        ' strSQL also feeds the error log in each Catch, so at the moment of a failure it holds
        ' the statement being built or run.
        Dim strSQL = ""
        ' Assigned only inside the lookup branch, and always to the same COUNT query text, so
        ' after the first lookup its value never changes. Its one reader is the SqlCommand
        ' constructor below. The Catch blocks log strSQL, not this variable, so the count query's
        ' text never shows up in a log line.
        Dim strCountSQL As String = ""
        ' Holds the column list of whichever INSERT is being built: the header, a linked
        ' transaction, a line or a group. Each path clears it before its first append. The first
        ' column added carries no comma, and every later one adds a leading comma. So a header
        ' with only TxnID and TxnDate holds "TxnID,TxnDate" at the point where the custom fields
        ' start being appended.
        Dim strInsert As String = ""
        ' Placeholder list kept in step with strInsert. Every block that appends a column name
        ' there also appends one placeholder here, at the same position, so the Nth column always
        ' receives the Nth value. Usually the placeholder is the column name with "@" in front, as
        ' with TxnDate and @TxnDate. The bracketed [Desc] column is the one pair where the two
        ' texts differ, because it is matched with @FooDesc.
        Dim strValue As String = ""
        ' Holds the ExecuteScalar result, a boxed Integer count. The comparison with 0 below works
        ' through late binding. It starts at 0, which selects the insert branch.
        Dim dr As Object = 0
        ' Child-row totals summed over every estimate whose header was written without error. Each
        ' one is the second argument to ChildRecordEvent in its child pass.
        Dim subCount As Long = 0
        ' Sums the top-level line counts only. Lines held inside a group live in that group's own
        ' estimateLineRetList, not in est.estimateLineRetList, so they never enter this total. The
        ' group pass also raises no per-line progress for them.
        Dim subLineCount As Long = 0
        ' Counts group rows taken from each estimate whose header was written. The lines nested in
        ' each group add nothing here. Example: one estimate with 2 groups of 5 lines each adds 2,
        ' not 12.
        Dim subLineGroupCount As Long = 0
        ' Position of the current child row within one estimate's child set, reset before that set
        ' starts.
        Dim linkedCount As Long = 0
        ' Set back to 0 when an estimate's lines begin, and raised by one before each line's
        ' progress event, so the first line reports 1 and not 0. Example: an estimate with 3 lines
        ' reports 1, 2 and 3 against subLineCount, and the next estimate that has lines starts
        ' again at 1.
        Dim lineCount As Long = 0
        ' Counts group rows only. Inserting the lines inside a group leaves it unchanged, so an
        ' estimate with 2 groups of 4 lines each reports 1 and then 2, even though 10 rows are
        ' written in all.
        Dim groupCount As Long = 0

        ' Each estimate runs in its own Try. A parse or SQL error on one is logged and the next
        ' one still runs. Rows already written for earlier estimates stay in the database.
        For Each est In _estimateList
            ' The Try covers the count lookup, building and running the statement, the row
            ' counter, the progress event and the child totals. An exception at any step skips
            ' every later step for this estimate. A failed estimate therefore adds nothing to
            ' gRowsAdded, gRowsUpdated or the three child totals, and it raises no RecordEvent.
            Try
                ' This is checked once per estimate, before any SQL runs. Exiting here also skips
                ' all three child passes, so headers written so far keep their old child rows.
                If gCancel Then
                    ' Listeners get CancelEvent before the routine returns. This routine only
                    ' reads gCancel and never clears it, so the flag is still set when control
                    ' goes back to the caller.
                    RaiseEvent CancelEvent()
                    ' Exit Sub from inside the Try runs no Catch. The cancelled estimate therefore
                    ' leaves no log line and no NewError entry. Its header is not written, and the
                    ' counters keep the values they reached with the previous estimate.
                    Exit Sub
                End If
                ' Cleared so the error log never shows the previous estimate's statement. The
                ' count query is held in strCountSQL, so a failure there logs an empty statement.
                strSQL = ""
                ' Raised once for each estimate the loop reaches, before the lookup and always
                ' with the same text. A listener sees one such message per header attempt,
                ' including attempts that fail a moment later during parsing or execution.
                RaiseEvent StatusEvent("Sending to database: Estimate")
                'check to see if this is an update or insert record
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' The lookup runs only when one of these three settings holds. Without it, the
                    ' branch below goes by dr as it stands. That is 0 until a lookup has run,
                    ' which selects insert.
                    strCountSQL = "SELECT COUNT(*) FROM estimate WHERE TxnID = @TxnID"
                    ' A new command is created for each lookup. Here the connection is passed to
                    ' the constructor, whereas the update and insert commands below get oConnSQL
                    ' through .Connection only once their statement is complete.
                    commandSQL = New SqlClient.SqlCommand(strCountSQL, oConnSQL)
                    ' SqlClient treats a parameter whose value is Nothing as not supplied, and the
                    ' query then fails. So a missing TxnID is sent as an empty string instead, and
                    ' it matches only rows whose TxnID is empty.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(est.TxnID, ""))
                    ' COUNT(*) returns exactly one row, so ExecuteScalar gives a boxed Integer and
                    ' never Nothing. Example: two stored rows with this TxnID give dr = 2 and the
                    ' UPDATE branch runs, while no match gives 0 and the INSERT branch runs. When
                    ' the lookup runs, a TxnID repeated later in the same list finds the row this
                    ' loop inserted a moment earlier, and so goes to UPDATE.
                    dr = commandSQL.ExecuteScalar
                End If
                ' A count above zero means at least one row already carries this TxnID. The UPDATE
                ' below changes every such row, not just one.
                If dr > 0 Then
                    ' The Replace further down matches the exact text "UPDATE estimate Set ,",
                    ' including this mixed casing and the single space after Set. If this literal
                    ' changes and that one does not, the comma is no longer removed, and the SET
                    ' list starts with a stray comma whenever TimeCreated is empty.
                    strSQL = "UPDATE estimate Set "
                    ' The SET list follows two rules. Text columns are always assigned, and an
                    ' empty value is written as DBNull, so an emptied field clears what was
                    ' stored. Date, number and boolean columns, and ExternalGUID and UserData, are
                    ' assigned only when non-empty, so an empty field leaves the stored value
                    ' unchanged.
                    commandSQL = New SqlClient.SqlCommand
                    ' Every call inside this With block adds to the fresh command: one parameter
                    ' per SET item and, when the estimate has a TxnID, one more for the WHERE
                    ' clause. Each parameter name is added at most once, because each block runs
                    ' once for each estimate and has no loop of its own.
                    With commandSQL
                        .Parameters.Clear()
                        ' TimeCreated opens the SET list without a comma, and every later item
                        ' begins with one. Keep this block first when reordering.
                        If est.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the same text
                            ' can give a different date under another regional setting. Text it
                            ' cannot parse throws FormatException, which abandons this estimate at
                            ' the Catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(est.TimeCreated))
                            ' If Convert.ToDateTime above throws, this append never happens. The
                            ' Catch then logs the statement as just "UPDATE estimate Set ", which
                            ' is a quick sign in the log that the first date could not be read.
                            strSQL = strSQL & "TimeCreated=@TimeCreated"
                        End If
                        ' Assigned only when present. An update that brings a new modification
                        ' time overwrites the stored one, and an update without it leaves the
                        ' earlier value in the row.
                        If est.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(est.TimeModified))
                            strSQL = strSQL & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is text, yet it follows the typed rule rather than the text
                        ' rule. It is written only when non-empty, and an empty value leaves the
                        ' stored EditSequence in place, unlike RefNumber or the address fields
                        ' further down.
                        If est.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", est.EditSequence)
                            strSQL = strSQL & ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse uses NumberStyles.Integer with the current culture, so
                        ' surrounding white space and a leading sign are accepted: " 42 " gives 42
                        ' and "-7" gives -7. A group separator is not accepted, so "1,000" throws
                        ' FormatException even under a culture that uses the comma for grouping.
                        If est.TxnNumber <> "" Then
                            ' Integer.Parse accepts only a whole number within the Int32 range.
                            ' "12.0" throws FormatException and "2147483648" throws
                            ' OverflowException. Either one abandons this estimate.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(est.TxnNumber))
                            ' When Integer.Parse throws, this append never runs. The statement the
                            ' Catch logs then ends with the last item that parsed, for example
                            ' "...,EditSequence=@EditSequence". The next name in the SET order is
                            ' the field that failed.
                            strSQL = strSQL & ",TxnNumber=@TxnNumber"
                        End If
                        ' A DBNull parameter writes SQL NULL. So on update, an estimate that no
                        ' longer names a customer clears both customer columns instead of keeping
                        ' the old ones.
                        If est.CustomerRef_ListID <> "" Then
                            ' Both branches add a parameter with the same name. So the SET item
                            ' appended after the If always has a value to bind: the ListID text,
                            ' or DBNull when it is empty.
                            .Parameters.AddWithValue("@CustomerRef_ListID", est.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value. SqlClient sends it as SQL NULL,
                            ' which is what makes an empty field clear its column on update.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' Appended outside the If, so this item appears in every UPDATE. Example:
                        ' an empty ListID with a FullName that is set gives CustomerRef_ListID =
                        ' NULL, while CustomerRef_FullName takes the new name. The two halves are
                        ' never checked against each other.
                        strSQL = strSQL & ",CustomerRef_ListID=@CustomerRef_ListID"
                        ' The FullName half is decided apart from the ListID half, so after an
                        ' update the two customer columns can differ in whether they hold a value.
                        If est.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", est.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' The class pair follows the same text rule as the customer pair. An
                        ' estimate that no longer carries a class has both class columns set to
                        ' NULL on update, whatever they held before.
                        If est.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", est.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        If est.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", est.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        ' The template pair is also assigned on every update. A template ListID
                        ' with no FullName stores the ListID and a NULL name, because neither half
                        ' depends on the other.
                        If est.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", est.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",TemplateRef_ListID=@TemplateRef_ListID"
                        If est.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", est.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' Like the other typed columns, an empty TxnDate is left out of the SET
                        ' list, so the stored date is kept.
                        If est.TxnDate <> "" Then
                            ' AddWithValue infers a DateTime parameter from the parsed value. Any
                            ' time of day in the text travels with it, and the server keeps or
                            ' drops that part according to the column's type.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(est.TxnDate))
                            strSQL = strSQL & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is compared with "" and stored as text, with no numeric parse.
                        ' A value such as "0012" therefore keeps its leading zeros, and letters or
                        ' dashes in it are stored unchanged.
                        If est.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", est.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",RefNumber=@RefNumber"
                        ' Each address's lines, city, state, postal code, country and note follow
                        ' the text rule: an empty value is written as NULL and clears the stored
                        ' value.
                        If est.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", est.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Addr1=@BillAddress_Addr1"
                        ' The address lines are separate columns with no link between them.
                        ' Emptying Addr2 while Addr3 keeps a value stores NULL in Addr2 and leaves
                        ' Addr3 where it is. The lines are not shifted up to close the gap.
                        If est.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", est.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Addr2=@BillAddress_Addr2"
                        If est.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", est.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Addr3=@BillAddress_Addr3"
                        If est.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", est.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Addr4=@BillAddress_Addr4"
                        If est.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", est.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Addr5=@BillAddress_Addr5"
                        ' City, State and PostalCode are stored as the raw strings given, with no
                        ' format check. A postal code such as "02134" keeps its leading zero
                        ' because it never passes through a numeric conversion.
                        If est.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", est.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_City=@BillAddress_City"
                        If est.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", est.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_State=@BillAddress_State"
                        If est.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", est.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If est.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", est.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Country=@BillAddress_Country"
                        If est.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", est.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",BillAddress_Note=@BillAddress_Note"
                        ' The ship address mirrors the bill address column for column, and nothing
                        ' here copies one into the other. An update that carries only a bill
                        ' address sets all ten ship columns to NULL: five lines, City, State,
                        ' PostalCode, Country and Note.
                        If est.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", est.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If est.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", est.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If est.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", est.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If est.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", est.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If est.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", est.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If est.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", est.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_City=@ShipAddress_City"
                        If est.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", est.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_State=@ShipAddress_State"
                        If est.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", est.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If est.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", est.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Country=@ShipAddress_Country"
                        If est.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", est.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ShipAddress_Note=@ShipAddress_Note"
                        ' Convert.ToBoolean on text accepts only "True" or "False", ignoring case
                        ' and surrounding white space. "1" or "0" throws FormatException and
                        ' abandons this estimate.
                        If est.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(est.IsActive))
                            ' Booleans follow the typed rule. An estimate sent without IsActive
                            ' cannot switch a stored flag off, and only an explicit "False" does
                            ' that.
                            strSQL = strSQL & ",IsActive=@IsActive"
                        End If
                        ' PONumber follows the text rule. So, unlike IsActive just above, an empty
                        ' value here clears the stored purchase order number instead of keeping
                        ' it.
                        If est.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", est.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",PONumber=@PONumber"
                        ' The terms ListID and FullName are each assigned on every update, and
                        ' each is NULL when empty. Removing terms from an estimate therefore
                        ' removes them from its row.
                        If est.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", est.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",TermsRef_ListID=@TermsRef_ListID"
                        If est.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", est.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",TermsRef_FullName=@TermsRef_FullName"
                        ' DueDate is typed. An estimate whose due date was removed keeps its old
                        ' stored due date on update, while the insert branch would simply leave
                        ' the column out for a new row.
                        If est.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(est.DueDate))
                            strSQL = strSQL & ",DueDate=@DueDate"
                        End If
                        ' The sales rep pair, and FOB after it, follow the text rule. Each is
                        ' assigned on every update and set to NULL when empty.
                        If est.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", est.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        If est.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", est.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        If est.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", est.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",FOB=@FOB"
                        ' Convert.ToDecimal reads decimal and group separators from the current
                        ' culture. Under en-US, "1,234.50" becomes 1234.50. Text it cannot read
                        ' throws and abandons this estimate.
                        If est.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(est.Subtotal))
                            ' Subtotal is stored as parsed. Nothing compares it with the line
                            ' amounts, which are written separately in a later pass and only when
                            ' child tables are enabled.
                            strSQL = strSQL & ",Subtotal=@Subtotal"
                        End If
                        If est.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", est.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If est.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", est.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        ' The percentage is stored as the number given, with no scaling. "7.5" is
                        ' written as 7.5, not 0.075.
                        If est.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(est.SalesTaxPercentage))
                            strSQL = strSQL & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        ' SalesTaxTotal is stored as given and is not worked out from Subtotal and
                        ' SalesTaxPercentage. Example: Subtotal 200 with percentage 7.5 implies
                        ' 15, but whatever SalesTaxTotal holds is what is written, even 14.99.
                        If est.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(est.SalesTaxTotal))
                            strSQL = strSQL & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' TotalAmount is stored as given as well. Nothing here checks that it
                        ' equals Subtotal plus SalesTaxTotal.
                        If est.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(est.TotalAmount))
                            strSQL = strSQL & ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency pair is assigned on every update, but ExchangeRate below is
                        ' not. An update that drops the currency therefore clears both currency
                        ' columns yet keeps the stored exchange rate.
                        If est.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", est.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If est.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", est.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' ExchangeRate and TotalAmountInHomeCurrency follow the typed rule. An
                        ' estimate sent without them keeps the values stored earlier.
                        If est.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(est.ExchangeRate))
                            strSQL = strSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' Parsed with Convert.ToDecimal in the current culture, like ExchangeRate,
                        ' and assigned only when present. A value that cannot be read abandons the
                        ' estimate just as a bad Subtotal would.
                        If est.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(est.TotalAmountInHomeCurrency))
                            strSQL = strSQL & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' Memo follows the text rule. A memo emptied in the source is cleared
                        ' here, not kept.
                        If est.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", est.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",Memo=@Memo"
                        ' The customer message pair is assigned on every update, with NULL for
                        ' each empty half.
                        If est.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", est.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        If est.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", est.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        ' IsToBeEmailed and IsTaxIncluded are each parsed on their own. Example:
                        ' IsToBeEmailed "true" converts, but IsTaxIncluded "yes" throws, and the
                        ' whole estimate is abandoned even though its statement was nearly
                        ' complete.
                        If est.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(est.IsToBeEmailed))
                            strSQL = strSQL & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If est.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(est.IsTaxIncluded))
                            strSQL = strSQL & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' ExternalGUID is text but follows the typed rule. It is written only when
                        ' present and is never cleared by an empty value.
                        If est.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", est.ExternalGUID)
                            strSQL = strSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' All fifteen custom fields are always assigned, so an emptied custom
                        ' field becomes NULL on update.
                        If est.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", est.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField1=@CustomField1"
                        ' These fifteen blocks differ only in the field number. The same
                        ' CustomField names are written by the header insert and by the line and
                        ' group inserts, and a change to one of these statements is not picked up
                        ' by the others.
                        If est.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", est.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField2=@CustomField2"
                        If est.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", est.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField3=@CustomField3"
                        If est.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", est.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField4=@CustomField4"
                        If est.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", est.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField5=@CustomField5"
                        If est.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", est.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField6=@CustomField6"
                        If est.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", est.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField7=@CustomField7"
                        If est.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", est.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField8=@CustomField8"
                        If est.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", est.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField9=@CustomField9"
                        If est.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", est.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField10=@CustomField10"
                        If est.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", est.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField11=@CustomField11"
                        If est.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", est.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField12=@CustomField12"
                        If est.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", est.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField13=@CustomField13"
                        If est.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", est.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField14=@CustomField14"
                        If est.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", est.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strSQL = strSQL & ",CustomField15=@CustomField15"
                        ' UserData is set only when non-empty, which keeps any stored value when
                        ' this run supplies none.
                        If est.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", est.UserData)
                            strSQL = strSQL & ",UserData=@UserData"
                        End If
                        ' When TimeCreated is empty, the first item appended begins with a comma:
                        ' ",TimeModified=..." or, if that is empty too, a later one such as
                        ' ",CustomerRef_ListID=...". This Replace removes that comma. The SET list
                        ' is never empty, because the text columns are appended whether or not
                        ' they have a value.
                        strSQL = strSQL.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")
                        'Where TxnID
                        If est.TxnID <> "" Then
                            ' Every row whose TxnID equals this value is updated. This is the same
                            ' set of rows the count query counted.
                            .Parameters.AddWithValue("@TxnID", est.TxnID)
                            ' The WHERE clause is added after the Replace. The Replace therefore
                            ' only ever works on the SET list, and the clause always comes last in
                            ' the statement.
                            strSQL = strSQL & " WHERE TxnID=@TxnID"
                        End If
                        ' ExecuteNonQuery needs oConnSQL to be open. This routine never opens or
                        ' closes it, so the caller owns its lifetime.
                        .Connection = oConnSQL
                        ' CommandType.Text is the SqlCommand default. Setting it makes clear that
                        ' CommandText is a plain statement and not the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' CommandText is set only once the string is complete. The row count that
                        ' ExecuteNonQuery returns is not read below, so gRowsUpdated rises by one
                        ' per estimate however many rows the statement changes.
                        .CommandText = strSQL
                    End With
                    ' The update counter is raised only after this call returns. An estimate whose
                    ' statement fails is never counted as updated.
                    commandSQL.ExecuteNonQuery()
                    'Close the command
                    commandSQL.Dispose()
                    'Update the count
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    ' Reset for each estimate because both lists are built by appending.
                    strInsert = ""
                    ' Cleared together with strInsert. The two lists are built in step, and text
                    ' left over from the previous estimate would put columns and values out of
                    ' line.
                    strValue = ""
                    ' Only non-empty fields enter the column list. Columns left out take the
                    ' table's default, or NULL where there is none. The custom fields are the
                    ' exception and are always listed.
                    strSQL = "INSERT INTO estimate ( "
                    ' The insert command starts without a connection. oConnSQL is attached after
                    ' the statement is assembled, just as in the update branch.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID opens both lists without a comma, and every later fragment begins
                        ' with one. Keep this block first when reordering columns.
                        If est.TxnID <> "" Then
                            ' In the insert branch, TxnID is written as a column value. In the
                            ' update branch it appears only in the WHERE clause. It is the first
                            ' block here, so it adds no comma.
                            .Parameters.AddWithValue("@TxnID", est.TxnID)
                            strInsert = strInsert & "TxnID"
                            strValue = strValue & "@TxnID"
                        End If
                        ' On insert, an empty TimeCreated is simply left out of both lists. There
                        ' is no earlier value to keep, so the column takes its table default.
                        If est.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(est.TimeCreated))
                            strInsert = strInsert & ",TimeCreated"
                            strValue = strValue & ",@TimeCreated"
                        End If
                        If est.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(est.TimeModified))
                            strInsert = strInsert & ",TimeModified"
                            strValue = strValue & ",@TimeModified"
                        End If
                        If est.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", est.EditSequence)
                            strInsert = strInsert & ",EditSequence"
                            strValue = strValue & ",@EditSequence"
                        End If
                        ' Uses the same Integer.Parse as the update branch. White space and a sign
                        ' are accepted, while a decimal point or a group separator throws and
                        ' abandons the estimate.
                        If est.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(est.TxnNumber))
                            strInsert = strInsert & ",TxnNumber"
                            strValue = strValue & ",@TxnNumber"
                        End If
                        ' The update branch's text rule does not apply here. An empty customer
                        ' ListID is left out instead of being sent as NULL. Example: a new
                        ' estimate with no customer lists neither customer column, so both take
                        ' their defaults.
                        If est.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", est.CustomerRef_ListID)
                            strInsert = strInsert & ",CustomerRef_ListID"
                            strValue = strValue & ",@CustomerRef_ListID"
                        End If
                        If est.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", est.CustomerRef_FullName)
                            strInsert = strInsert & ",CustomerRef_FullName"
                            strValue = strValue & ",@CustomerRef_FullName"
                        End If
                        If est.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", est.ClassRef_ListID)
                            strInsert = strInsert & ",ClassRef_ListID"
                            strValue = strValue & ",@ClassRef_ListID"
                        End If
                        If est.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", est.ClassRef_FullName)
                            strInsert = strInsert & ",ClassRef_FullName"
                            strValue = strValue & ",@ClassRef_FullName"
                        End If
                        If est.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", est.TemplateRef_ListID)
                            strInsert = strInsert & ",TemplateRef_ListID"
                            strValue = strValue & ",@TemplateRef_ListID"
                        End If
                        If est.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", est.TemplateRef_FullName)
                            strInsert = strInsert & ",TemplateRef_FullName"
                            strValue = strValue & ",@TemplateRef_FullName"
                        End If
                        ' TxnDate parses with Convert.ToDateTime under the current culture, as in
                        ' the update branch. An insert and a later update of the same text store
                        ' the same value as long as the culture is the same.
                        If est.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(est.TxnDate))
                            strInsert = strInsert & ",TxnDate"
                            strValue = strValue & ",@TxnDate"
                        End If
                        If est.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", est.RefNumber)
                            strInsert = strInsert & ",RefNumber"
                            strValue = strValue & ",@RefNumber"
                        End If
                        ' Each bill address column is listed only when non-empty. An address with
                        ' Addr1 and City but no Addr2 adds just those two columns, and the rest
                        ' take their defaults.
                        If est.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", est.BillAddress_Addr1)
                            strInsert = strInsert & ",BillAddress_Addr1"
                            strValue = strValue & ",@BillAddress_Addr1"
                        End If
                        If est.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", est.BillAddress_Addr2)
                            strInsert = strInsert & ",BillAddress_Addr2"
                            strValue = strValue & ",@BillAddress_Addr2"
                        End If
                        If est.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", est.BillAddress_Addr3)
                            strInsert = strInsert & ",BillAddress_Addr3"
                            strValue = strValue & ",@BillAddress_Addr3"
                        End If
                        If est.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", est.BillAddress_Addr4)
                            strInsert = strInsert & ",BillAddress_Addr4"
                            strValue = strValue & ",@BillAddress_Addr4"
                        End If
                        If est.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", est.BillAddress_Addr5)
                            strInsert = strInsert & ",BillAddress_Addr5"
                            strValue = strValue & ",@BillAddress_Addr5"
                        End If
                        If est.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", est.BillAddress_City)
                            strInsert = strInsert & ",BillAddress_City"
                            strValue = strValue & ",@BillAddress_City"
                        End If
                        If est.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", est.BillAddress_State)
                            strInsert = strInsert & ",BillAddress_State"
                            strValue = strValue & ",@BillAddress_State"
                        End If
                        If est.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", est.BillAddress_PostalCode)
                            strInsert = strInsert & ",BillAddress_PostalCode"
                            strValue = strValue & ",@BillAddress_PostalCode"
                        End If
                        If est.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", est.BillAddress_Country)
                            strInsert = strInsert & ",BillAddress_Country"
                            strValue = strValue & ",@BillAddress_Country"
                        End If
                        If est.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", est.BillAddress_Note)
                            strInsert = strInsert & ",BillAddress_Note"
                            strValue = strValue & ",@BillAddress_Note"
                        End If
                        ' The ship address columns are listed under the same rule. A new estimate
                        ' with no ship address adds none of the ten ship columns.
                        If est.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", est.ShipAddress_Addr1)
                            strInsert = strInsert & ",ShipAddress_Addr1"
                            strValue = strValue & ",@ShipAddress_Addr1"
                        End If
                        If est.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", est.ShipAddress_Addr2)
                            strInsert = strInsert & ",ShipAddress_Addr2"
                            strValue = strValue & ",@ShipAddress_Addr2"
                        End If
                        If est.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", est.ShipAddress_Addr3)
                            strInsert = strInsert & ",ShipAddress_Addr3"
                            strValue = strValue & ",@ShipAddress_Addr3"
                        End If
                        If est.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", est.ShipAddress_Addr4)
                            strInsert = strInsert & ",ShipAddress_Addr4"
                            strValue = strValue & ",@ShipAddress_Addr4"
                        End If
                        If est.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", est.ShipAddress_Addr5)
                            strInsert = strInsert & ",ShipAddress_Addr5"
                            strValue = strValue & ",@ShipAddress_Addr5"
                        End If
                        If est.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", est.ShipAddress_City)
                            strInsert = strInsert & ",ShipAddress_City"
                            strValue = strValue & ",@ShipAddress_City"
                        End If
                        If est.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", est.ShipAddress_State)
                            strInsert = strInsert & ",ShipAddress_State"
                            strValue = strValue & ",@ShipAddress_State"
                        End If
                        If est.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", est.ShipAddress_PostalCode)
                            strInsert = strInsert & ",ShipAddress_PostalCode"
                            strValue = strValue & ",@ShipAddress_PostalCode"
                        End If
                        If est.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", est.ShipAddress_Country)
                            strInsert = strInsert & ",ShipAddress_Country"
                            strValue = strValue & ",@ShipAddress_Country"
                        End If
                        If est.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", est.ShipAddress_Note)
                            strInsert = strInsert & ",ShipAddress_Note"
                            strValue = strValue & ",@ShipAddress_Note"
                        End If
                        ' An omitted IsActive takes the column's default on insert. Only text that
                        ' Convert.ToBoolean accepts, "True" or "False" in any case, reaches the
                        ' column.
                        If est.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(est.IsActive))
                            strInsert = strInsert & ",IsActive"
                            strValue = strValue & ",@IsActive"
                        End If
                        If est.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", est.PONumber)
                            strInsert = strInsert & ",PONumber"
                            strValue = strValue & ",@PONumber"
                        End If
                        If est.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", est.TermsRef_ListID)
                            strInsert = strInsert & ",TermsRef_ListID"
                            strValue = strValue & ",@TermsRef_ListID"
                        End If
                        If est.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", est.TermsRef_FullName)
                            strInsert = strInsert & ",TermsRef_FullName"
                            strValue = strValue & ",@TermsRef_FullName"
                        End If
                        If est.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(est.DueDate))
                            strInsert = strInsert & ",DueDate"
                            strValue = strValue & ",@DueDate"
                        End If
                        If est.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", est.SalesRepRef_ListID)
                            strInsert = strInsert & ",SalesRepRef_ListID"
                            strValue = strValue & ",@SalesRepRef_ListID"
                        End If
                        If est.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", est.SalesRepRef_FullName)
                            strInsert = strInsert & ",SalesRepRef_FullName"
                            strValue = strValue & ",@SalesRepRef_FullName"
                        End If
                        If est.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", est.FOB)
                            strInsert = strInsert & ",FOB"
                            strValue = strValue & ",@FOB"
                        End If
                        ' Subtotal, SalesTaxPercentage, SalesTaxTotal and TotalAmount are each
                        ' parsed on their own with Convert.ToDecimal. "$12.00" throws because no
                        ' currency symbol is allowed, and "1E3" throws because exponents are not.
                        If est.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(est.Subtotal))
                            strInsert = strInsert & ",Subtotal"
                            strValue = strValue & ",@Subtotal"
                        End If
                        If est.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", est.ItemSalesTaxRef_ListID)
                            strInsert = strInsert & ",ItemSalesTaxRef_ListID"
                            strValue = strValue & ",@ItemSalesTaxRef_ListID"
                        End If
                        If est.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", est.ItemSalesTaxRef_FullName)
                            strInsert = strInsert & ",ItemSalesTaxRef_FullName"
                            strValue = strValue & ",@ItemSalesTaxRef_FullName"
                        End If
                        If est.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(est.SalesTaxPercentage))
                            strInsert = strInsert & ",SalesTaxPercentage"
                            strValue = strValue & ",@SalesTaxPercentage"
                        End If
                        If est.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(est.SalesTaxTotal))
                            strInsert = strInsert & ",SalesTaxTotal"
                            strValue = strValue & ",@SalesTaxTotal"
                        End If
                        If est.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(est.TotalAmount))
                            strInsert = strInsert & ",TotalAmount"
                            strValue = strValue & ",@TotalAmount"
                        End If
                        If est.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", est.CurrencyRef_ListID)
                            strInsert = strInsert & ",CurrencyRef_ListID"
                            strValue = strValue & ",@CurrencyRef_ListID"
                        End If
                        If est.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", est.CurrencyRef_FullName)
                            strInsert = strInsert & ",CurrencyRef_FullName"
                            strValue = strValue & ",@CurrencyRef_FullName"
                        End If
                        ' On insert, the exchange rate is listed whenever it is present, whether
                        ' or not a currency was given.
                        If est.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(est.ExchangeRate))
                            strInsert = strInsert & ",ExchangeRate"
                            strValue = strValue & ",@ExchangeRate"
                        End If
                        If est.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(est.TotalAmountInHomeCurrency))
                            strInsert = strInsert & ",TotalAmountInHomeCurrency"
                            strValue = strValue & ",@TotalAmountInHomeCurrency"
                        End If
                        If est.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", est.Memo)
                            strInsert = strInsert & ",Memo"
                            strValue = strValue & ",@Memo"
                        End If
                        If est.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", est.CustomerMsgRef_ListID)
                            strInsert = strInsert & ",CustomerMsgRef_ListID"
                            strValue = strValue & ",@CustomerMsgRef_ListID"
                        End If
                        If est.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", est.CustomerMsgRef_FullName)
                            strInsert = strInsert & ",CustomerMsgRef_FullName"
                            strValue = strValue & ",@CustomerMsgRef_FullName"
                        End If
                        If est.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(est.IsToBeEmailed))
                            strInsert = strInsert & ",IsToBeEmailed"
                            strValue = strValue & ",@IsToBeEmailed"
                        End If
                        If est.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(est.IsTaxIncluded))
                            strInsert = strInsert & ",IsTaxIncluded"
                            strValue = strValue & ",@IsTaxIncluded"
                        End If
                        ' ExternalGUID is stored as the text given. No Guid parse checks its
                        ' format here, so any non-empty string is written.
                        If est.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", est.ExternalGUID)
                            strInsert = strInsert & ",ExternalGUID"
                            strValue = strValue & ",@ExternalGUID"
                        End If
                        ' The customer sales tax code and Other are written only by this insert
                        ' branch. The update branch has no assignment for them, so they keep the
                        ' values stored when the row was first inserted.
                        If est.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", est.CustSalesTaxCodeRef_ListID)
                            strInsert = strInsert & ",CustSalesTaxCodeRef_ListID"
                            strValue = strValue & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If est.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", est.CustSalesTaxCodeRef_FullName)
                            strInsert = strInsert & ",CustSalesTaxCodeRef_FullName"
                            strValue = strValue & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If est.Other <> "" Then
                            .Parameters.AddWithValue("@Other", est.Other)
                            strInsert = strInsert & ",Other"
                            strValue = strValue & ",@Other"
                        End If
                        ' Because these fifteen are always listed, an estimate with only a TxnID
                        ' still gives a complete statement. Its columns are TxnID plus
                        ' CustomField1 through CustomField15, and each empty custom field is NULL.
                        If est.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", est.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The custom field name and its placeholder are appended outside the If,
                        ' after the parameter. Both lists therefore gain an entry whether the
                        ' value is text or DBNull.
                        strInsert = strInsert & ",CustomField1"
                        strValue = strValue & ",@CustomField1"
                        If est.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", est.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField2"
                        strValue = strValue & ",@CustomField2"
                        If est.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", est.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField3"
                        strValue = strValue & ",@CustomField3"
                        If est.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", est.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField4"
                        strValue = strValue & ",@CustomField4"
                        If est.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", est.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField5"
                        strValue = strValue & ",@CustomField5"
                        If est.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", est.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField6"
                        strValue = strValue & ",@CustomField6"
                        If est.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", est.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField7"
                        strValue = strValue & ",@CustomField7"
                        If est.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", est.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField8"
                        strValue = strValue & ",@CustomField8"
                        If est.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", est.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField9"
                        strValue = strValue & ",@CustomField9"
                        If est.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", est.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField10"
                        strValue = strValue & ",@CustomField10"
                        If est.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", est.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField11"
                        strValue = strValue & ",@CustomField11"
                        If est.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", est.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField12"
                        strValue = strValue & ",@CustomField12"
                        If est.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", est.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField13"
                        strValue = strValue & ",@CustomField13"
                        If est.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", est.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField14"
                        strValue = strValue & ",@CustomField14"
                        If est.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", est.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strInsert = strInsert & ",CustomField15"
                        strValue = strValue & ",@CustomField15"
                        ' UserData is the last optional column. When empty it is left out, so this
                        ' insert never writes NULL to it explicitly.
                        If est.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", est.UserData)
                            strInsert = strInsert & ",UserData"
                            strValue = strValue & ",@UserData"
                        End If
                        ' Example: with TxnID and TxnDate set and everything else empty, this
                        ' gives "INSERT INTO estimate (
                        ' TxnID,TxnDate,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TxnDate,@CustomField1,...,@CustomField15 )". The two lists stay
                        ' aligned because every block appends to both.
                        strSQL = strSQL & strInsert & " ) VALUES ( " & strValue & " )"

                        ' As in the update branch, the count that ExecuteNonQuery returns is not
                        ' read. gRowsAdded rises by one for each estimate whose insert returns
                        ' without an exception.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With

                    'Execute the query
                    commandSQL.ExecuteNonQuery()
                    'Close the command
                    commandSQL.Dispose()
                    'Update the count
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
                ' Progress is rows added plus rows updated, measured against gtotalRecord. A
                ' failed estimate adds to neither, so the count can finish below the total. Both
                ' counters are globals and are not reset here, so they include anything counted
                ' before this call.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)
                ' This point is reached only when the header was written, so the child totals
                ' leave out estimates whose header failed. The passes below still attempt the
                ' child rows of those estimates.
                subCount = subCount + est.linkedTxnList.Count
                ' The line total grows only here, after the header succeeds. Example: three
                ' estimates with 4, 0 and 2 lines give subLineCount 6 if the second header fails,
                ' and 2 if the first one fails.
                subLineCount = subLineCount + est.estimateLineRetList.Count
                ' Group rows are added per estimate in the same way, so the group pass measures
                ' progress against groups from successful headers only.
                subLineGroupCount = subLineGroupCount + est.estimateLineGroupRetList.Count
            Catch ex As Exception
                ' The log line holds the TxnID, the statement text with parameter names but no
                ' values, and the exception message. NewError records the same failure against
                ' TableNameQB. Control then returns to the For Each.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & est.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                ' NewError gets TableNameQB, a fixed description, the exception message and an
                ' empty string. Nothing is rethrown, so a failed header never reaches the caller
                ' as an exception.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

        ' Child tables are written only when this setting is on. Each of the three passes walks
        ' the whole list again. So every estimate's linked transactions are written before any
        ' line, and every line before any group.
        If gSupportSubTablesPopulate Then
            ' Each estimate in this pass has its own Try. A failure in one estimate's linked rows
            ' does not stop the next estimate's. Example: with three estimates, a bad Amount in
            ' the second leaves the first and third fully replaced.
            For Each est In _estimateList
                ' An estimate with no linked transactions is skipped whole, so the rows already
                ' stored for it in linkedtxnret are not deleted.
                If est.linkedTxnList.Count > 0 Then
                    ' The Try begins before the cancel check and the delete. If
                    ' DeleteChildRecordFromDB throws, the failure is logged under this estimate's
                    ' TxnID and no linked row is inserted for it.
                    Try
                        ' This is checked once per estimate that has linked rows. A cancel here
                        ' leaves this estimate and all later ones with their old rows, in this
                        ' table and in the two tables handled after it.
                        If gCancel Then
                            ' A cancel seen here has already let earlier estimates in this pass
                            ' have their linked rows replaced.
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the line and group passes for every estimate,
                            ' including those whose linked rows were just replaced. So the linked
                            ' table can be current while the line tables are not.
                            Exit Sub
                        End If
                        'first delete any existing
                        DeleteChildRecordFromDB("linkedtxnret", est.TxnID)
                        ' The delete above and the inserts below each run as their own statement,
                        ' and nothing here wraps them in a transaction. So a failure partway
                        ' through leaves this estimate with only the linked rows inserted before
                        ' it, and the Catch then moves on to the next estimate.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' Both events are raised after the delete has returned and before the
                        ' first insert, so a listener sees the table name only once the old rows
                        ' are gone.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        linkedCount = 0
                        ' Position numbering restarts for each estimate. The total stays the sum
                        ' built during the header pass.
                        For Each linked In est.linkedTxnList
                            ' Incremented before the event is raised, so the first row of each
                            ' estimate reports 1.
                            linkedCount = linkedCount + 1
                            ' Example: with two estimates holding 2 and 3 linked rows, the total
                            ' is 5, and the first estimate reports 1 of 5 and then 2 of 5.
                            RaiseEvent ChildRecordEvent(linkedCount, subCount)
                            ' All three strings are cleared for each row. The first column needs
                            ' no leading comma only because strInsert is empty when that column is
                            ' appended.
                            strSQL = ""
                            strInsert = ""
                            strValue = ""
                            ' The table name is built from literals, and only the values travel as
                            ' parameters.
                            strSQL = "INSERT INTO " & "linkedtxnret" & " ( "
                            ' A new command is made for each linked row, so its parameters hold
                            ' only this row's values and no names left from the previous row.
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' This TxnID comes from the linked record itself, not from est.
                                If linked.TxnID <> "" Then
                                    ' When the linked record has a TxnID, it becomes the first
                                    ' column, so it adds no comma.
                                    .Parameters.AddWithValue("@TxnID", linked.TxnID)
                                    strInsert = strInsert & "TxnID"
                                    strValue = strValue & "@TxnID"
                                End If
                                ' TxnType, RefNumber and LinkType are stored as text exactly as
                                ' given. None is checked against a list of allowed values.
                                If linked.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", linked.TxnType)
                                    strInsert = strInsert & ",TxnType"
                                    strValue = strValue & ",@TxnType"
                                End If
                                ' The linked date uses the same culture-dependent parse as the
                                ' header dates. Unreadable text abandons the rest of this
                                ' estimate's linked rows.
                                If linked.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linked.TxnDate))
                                    strInsert = strInsert & ",TxnDate"
                                    strValue = strValue & ",@TxnDate"
                                End If
                                If linked.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", linked.RefNumber)
                                    strInsert = strInsert & ",RefNumber"
                                    strValue = strValue & ",@RefNumber"
                                End If
                                If linked.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", linked.LinkType)
                                    strInsert = strInsert & ",LinkType"
                                    strValue = strValue & ",@LinkType"
                                End If
                                ' Amount goes through Convert.ToDecimal with the current culture.
                                ' An unreadable value stops this estimate's remaining linked rows.
                                If linked.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linked.Amount))
                                    strInsert = strInsert & ",Amount"
                                    strValue = strValue & ",@Amount"
                                End If
                                If linked.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the linked record as given.
                                    ' Nothing in this pass copies a value from est into it, so
                                    ' whatever ties the row to its estimate must already be in the
                                    ' object.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linked.PARENT_IDKEY)
                                    strInsert = strInsert & ",PARENT_IDKEY"
                                    strValue = strValue & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an absent sequence number. The value is sent as text,
                                ' so the server converts it to the column's type.
                                If linked.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", linked.SeqNum.ToString)
                                    strInsert = strInsert & ",SeqNum"
                                    strValue = strValue & ",@SeqNum"
                                End If
                                ' Assembled the same way as the header insert. Only non-empty
                                ' fields are listed, and TxnID must stay first to open both lists.
                                strSQL = strSQL & strInsert & " ) VALUES ( " & strValue & " )"

                                ' Each linked insert runs as soon as it is built. With no
                                ' batching, N linked rows take N separate executions on oConnSQL.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With
                            'Execute the query
                            commandSQL.ExecuteNonQuery()
                            'Close the command
                            commandSQL.Dispose()

                        Next
                        ' An empty name tells listeners that this estimate's child table is
                        ' finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The log uses the estimate's TxnID, not the linked row's own TxnID.
                        ' strSQL shows the linked insert that failed, or the part of it built
                        ' before a parse threw.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & est.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next

            ' The line pass starts only after every estimate's linked rows are done. A cancel seen
            ' in the linked pass never reaches here, because it leaves the routine.
            For Each est In _estimateList
                ' As in the linked pass, an estimate with no top-level lines is skipped, and this
                ' pass deletes none of its stored rows in estimatelineret.
                If est.estimateLineRetList.Count > 0 Then
                    Try
                        ' Checked once for each estimate that has top-level lines, before its
                        ' delete. A cancel therefore never stops an estimate between its delete
                        ' and its inserts.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'first delete any existing
                        DeleteChildRecordFromDB("estimatelineret", est.TxnID)
                        ' The estimate's rows were deleted by TxnID just above. A line that fails
                        ' to insert leaves the lines before it stored and the ones after it
                        ' missing.
                        RaiseEvent ChildTableEvent("EstimateLineRet")
                        RaiseEvent StatusEvent("Sending to database: EstimateLineRet")
                        lineCount = 0
                        For Each lineRet In est.estimateLineRetList
                            ' Example: an estimate with 2 lines, when subLineCount is 9, reports 1
                            ' of 9 and then 2 of 9.
                            lineCount = lineCount + 1
                            ' Reports this line's position within the estimate against the total
                            ' from the header pass.
                            RaiseEvent ChildRecordEvent(lineCount, subLineCount)
                            ' strSQL is cleared for each line, so the log in the Catch shows only
                            ' the line that failed, or the part of it built before a parse threw.
                            strSQL = ""
                            strInsert = ""
                            strValue = ""
                            ' Top-level lines and group lines share this table and this statement
                            ' shape.
                            strSQL = "INSERT INTO " & "estimatelineret" & " ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID opens both lists without a comma. Keep it first so
                                ' every later fragment's leading comma lands correctly.
                                If lineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", lineRet.TxnLineID)
                                    strInsert = strInsert & "TxnLineID"
                                    strValue = strValue & "@TxnLineID"
                                End If

                                ' The item pair is listed only when non-empty. Nothing needs
                                ' clearing here, because each row is new after the delete.
                                If lineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", lineRet.ItemRef_ListID)
                                    strInsert = strInsert & ",ItemRef_ListID"
                                    strValue = strValue & ",@ItemRef_ListID"
                                End If
                                If lineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", lineRet.ItemRef_FullName)
                                    strInsert = strInsert & ",ItemRef_FullName"
                                    strValue = strValue & ",@ItemRef_FullName"
                                End If
                                ' Desc is a T-SQL keyword, so the column name is bracketed. The
                                ' parameter name only has to match its entry in strValue.
                                If lineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", lineRet.Desc)
                                    strInsert = strInsert & ",[Desc]"
                                    strValue = strValue & ",@FooDesc"
                                End If
                                ' Quantity, rates and amounts are read with Convert.ToDecimal in
                                ' the current culture. One unreadable value abandons the remaining
                                ' lines of this estimate.
                                If lineRet.Quantity <> "" Then
                                    ' Under a culture whose decimal separator is ".", "2.5"
                                    ' becomes 2.5. A currency symbol or an exponent throws, as in
                                    ' the header.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lineRet.Quantity))
                                    strInsert = strInsert & ",Quantity"
                                    strValue = strValue & ",@Quantity"
                                End If
                                If lineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text. Quantity is not converted
                                    ' by unit here.
                                    .Parameters.AddWithValue("@UnitOfMeasure", lineRet.UnitOfMeasure)
                                    strInsert = strInsert & ",UnitOfMeasure"
                                    strValue = strValue & ",@UnitOfMeasure"
                                End If
                                ' The override unit-of-measure set pair is listed only when
                                ' present, and each half is decided on its own.
                                If lineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lineRet.OverrideUOMSetRef_ListID)
                                    strInsert = strInsert & ",OverrideUOMSetRef_ListID"
                                    strValue = strValue & ",@OverrideUOMSetRef_ListID"
                                End If
                                If lineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lineRet.OverrideUOMSetRef_FullName)
                                    strInsert = strInsert & ",OverrideUOMSetRef_FullName"
                                    strValue = strValue & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are separate columns, each written only
                                ' when the line supplies it.
                                If lineRet.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lineRet.Rate))
                                    strInsert = strInsert & ",Rate"
                                    strValue = strValue & ",@Rate"
                                End If
                                If lineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(lineRet.RatePercent))
                                    strInsert = strInsert & ",RatePercent"
                                    strValue = strValue & ",@RatePercent"
                                End If
                                ' Each line carries its own class pair, stored apart from the
                                ' header's class columns.
                                If lineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", lineRet.ClassRef_ListID)
                                    strInsert = strInsert & ",ClassRef_ListID"
                                    strValue = strValue & ",@ClassRef_ListID"
                                End If
                                If lineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", lineRet.ClassRef_FullName)
                                    strInsert = strInsert & ",ClassRef_FullName"
                                    strValue = strValue & ",@ClassRef_FullName"
                                End If
                                ' Amount is stored as given, not as Quantity times Rate. Example:
                                ' Quantity 3 and Rate 10 with Amount 28 stores 28.
                                If lineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lineRet.Amount))
                                    strInsert = strInsert & ",Amount"
                                    strValue = strValue & ",@Amount"
                                End If
                                ' TaxAmount is stored as given as well. Nothing here relates it to
                                ' the header's SalesTaxTotal.
                                If lineRet.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(lineRet.TaxAmount))
                                    strInsert = strInsert & ",TaxAmount"
                                    strValue = strValue & ",@TaxAmount"
                                End If
                                ' The inventory site pair and the site location pair below are
                                ' each listed only when present.
                                If lineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", lineRet.InvSiteRef_ListID)
                                    strInsert = strInsert & ",InvSiteRef_ListID"
                                    strValue = strValue & ",@InvSiteRef_ListID"
                                End If
                                If lineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", lineRet.InvSiteRef_FullName)
                                    strInsert = strInsert & ",InvSiteRef_FullName"
                                    strValue = strValue & ",@InvSiteRef_FullName"
                                End If
                                If lineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)
                                    strInsert = strInsert & ",InvSiteLocRef_ListID"
                                    strValue = strValue & ",@InvSiteLocRef_ListID"
                                End If
                                If lineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)
                                    strInsert = strInsert & ",InvSiteLocRef_FullName"
                                    strValue = strValue & ",@InvSiteLocRef_FullName"
                                End If
                                ' The line's sales tax code is kept on the line row. It is
                                ' separate from the header's customer sales tax code.
                                If lineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lineRet.SalesTaxCodeRef_ListID)
                                    strInsert = strInsert & ",SalesTaxCodeRef_ListID"
                                    strValue = strValue & ",@SalesTaxCodeRef_ListID"
                                End If
                                If lineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lineRet.SalesTaxCodeRef_FullName)
                                    strInsert = strInsert & ",SalesTaxCodeRef_FullName"
                                    strValue = strValue & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' MarkupRate and MarkupRatePercent are likewise independent.
                                ' Either one, both or neither may be stored.
                                If lineRet.MarkupRate <> "" Then
                                    .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(lineRet.MarkupRate))
                                    strInsert = strInsert & ",MarkupRate"
                                    strValue = strValue & ",@MarkupRate"
                                End If
                                If lineRet.MarkupRatePercent <> "" Then
                                    .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(lineRet.MarkupRatePercent))
                                    strInsert = strInsert & ",MarkupRatePercent"
                                    strValue = strValue & ",@MarkupRatePercent"
                                End If
                                ' Other1 and Other2 are plain text columns, each listed only when
                                ' non-empty.
                                If lineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", lineRet.Other1)
                                    strInsert = strInsert & ",Other1"
                                    strValue = strValue & ",@Other1"
                                End If
                                If lineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", lineRet.Other2)
                                    strInsert = strInsert & ",Other2"
                                    strValue = strValue & ",@Other2"
                                End If
                                ' Custom fields are always listed, as NULL when empty, so every
                                ' line insert names at least these fifteen columns.
                                If lineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", lineRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField1"
                                strValue = strValue & ",@CustomField1"
                                If lineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", lineRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField2"
                                strValue = strValue & ",@CustomField2"
                                If lineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", lineRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField3"
                                strValue = strValue & ",@CustomField3"
                                If lineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", lineRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField4"
                                strValue = strValue & ",@CustomField4"
                                If lineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", lineRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField5"
                                strValue = strValue & ",@CustomField5"
                                If lineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", lineRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField6"
                                strValue = strValue & ",@CustomField6"
                                If lineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", lineRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField7"
                                strValue = strValue & ",@CustomField7"
                                If lineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", lineRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField8"
                                strValue = strValue & ",@CustomField8"
                                If lineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", lineRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField9"
                                strValue = strValue & ",@CustomField9"
                                If lineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", lineRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField10"
                                strValue = strValue & ",@CustomField10"
                                If lineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", lineRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField11"
                                strValue = strValue & ",@CustomField11"
                                If lineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", lineRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField12"
                                strValue = strValue & ",@CustomField12"
                                If lineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", lineRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField13"
                                strValue = strValue & ",@CustomField13"
                                If lineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", lineRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField14"
                                strValue = strValue & ",@CustomField14"
                                If lineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", lineRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField15"
                                strValue = strValue & ",@CustomField15"
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are stored as the line object
                                ' carries them. Each is left out when empty.
                                If lineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lineRet.PARENT_IDKEY)
                                    strInsert = strInsert & ",PARENT_IDKEY"
                                    strValue = strValue & ",@PARENT_IDKEY"
                                End If
                                If lineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", lineRet.GroupPARENT_IDKEY)
                                    strInsert = strInsert & ",GroupPARENT_IDKEY"
                                    strValue = strValue & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks no sequence number. The value is sent as text for the
                                ' server to convert.
                                If lineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", lineRet.SeqNum.ToString)
                                    strInsert = strInsert & ",SeqNum"
                                    strValue = strValue & ",@SeqNum"
                                End If

                                ' Example: a line with only TxnLineID and Amount gives "INSERT
                                ' INTO estimatelineret (
                                ' TxnLineID,Amount,CustomField1,...,CustomField15 ) VALUES (
                                ' @TxnLineID,@Amount,@CustomField1,...,@CustomField15 )".
                                strSQL = strSQL & strInsert & " ) VALUES ( " & strValue & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With
                            'Execute the query
                            commandSQL.ExecuteNonQuery()
                            'Close the command
                            commandSQL.Dispose()

                        Next
                        ' Raised only after the last line of this estimate is inserted. When a
                        ' line fails, control goes to the Catch and this event is not raised for
                        ' that estimate.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure here ends this estimate's line pass, and the loop moves on to
                        ' the next estimate's lines.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & est.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        ' After logging, the loop moves on to the next estimate's lines. The lines
                        ' inserted before the failure stay stored.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next

            ' The group pass runs last. Its group lines go into estimatelineret after the line
            ' pass has already replaced the top-level lines, so no line pass delete runs after a
            ' group line is written.
            For Each est In _estimateList
                ' Each group row is followed by the lines it contains. Those lines go into
                ' estimatelineret, the same table used for top-level lines.
                If est.estimateLineGroupRetList.Count > 0 Then
                    Try
                        ' A cancel here leaves this estimate and all later ones with their old
                        ' group rows and old group lines.
                        If gCancel Then
                            ' Leaving here ends the routine with every earlier estimate's groups
                            ' replaced, and this estimate's groups and all later ones untouched.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'first delete any existing
                        DeleteChildRecordFromDB("estimatelinegroupret", est.TxnID)
                        ' The estimate's groups were deleted by TxnID just above. Each group's
                        ' lines are cleared further down, one group at a time.
                        RaiseEvent ChildTableEvent("EstimateLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: EstimateLineGroupRet")
                        ' Reset for each estimate, so groups are numbered from 1 within each one.
                        groupCount = 0
                        For Each groupRet In est.estimateLineGroupRetList
                            groupCount = groupCount + 1
                            ' Reports this group's position within the estimate against the total
                            ' from the header pass.
                            RaiseEvent ChildRecordEvent(groupCount, subLineGroupCount)
                            ' The same three strings serve the group row and each of its lines, so
                            ' every statement clears them before it starts building.
                            strSQL = ""
                            strInsert = ""
                            strValue = ""
                            strSQL = "INSERT INTO " & "estimatelinegroupret" & " ( "
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' This is the group row's own TxnLineID. It is also the key used
                                ' to clear this group's lines below.
                                If groupRet.TxnLineID <> "" Then
                                    ' When present, it is the first column, so it adds no comma.
                                    .Parameters.AddWithValue("@TxnLineID", groupRet.TxnLineID)
                                    strInsert = strInsert & "TxnLineID"
                                    strValue = strValue & "@TxnLineID"
                                End If
                                ' The item group pair names the group item. Each half is listed
                                ' only when present.
                                If groupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", groupRet.ItemGroupRef_ListID)
                                    strInsert = strInsert & ",ItemGroupRef_ListID"
                                    strValue = strValue & ",@ItemGroupRef_ListID"
                                End If
                                If groupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", groupRet.ItemGroupRef_FullName)
                                    strInsert = strInsert & ",ItemGroupRef_FullName"
                                    strValue = strValue & ",@ItemGroupRef_FullName"
                                End If
                                ' The group description uses the same bracketed [Desc] column and
                                ' @FooDesc parameter as the line inserts.
                                If groupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", groupRet.Desc)
                                    strInsert = strInsert & ",[Desc]"
                                    strValue = strValue & ",@FooDesc"
                                End If
                                ' Group Quantity parses with Convert.ToDecimal like line
                                ' quantities. A value that cannot be read ends this estimate's
                                ' group pass before this group row is written.
                                If groupRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(groupRet.Quantity))
                                    strInsert = strInsert & ",Quantity"
                                    strValue = strValue & ",@Quantity"
                                End If
                                If groupRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", groupRet.UnitOfMeasure)
                                    strInsert = strInsert & ",UnitOfMeasure"
                                    strValue = strValue & ",@UnitOfMeasure"
                                End If
                                If groupRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", groupRet.OverrideUOMSetRef_ListID)
                                    strInsert = strInsert & ",OverrideUOMSetRef_ListID"
                                    strValue = strValue & ",@OverrideUOMSetRef_ListID"
                                End If
                                If groupRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", groupRet.OverrideUOMSetRef_FullName)
                                    strInsert = strInsert & ",OverrideUOMSetRef_FullName"
                                    strValue = strValue & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' IsPrintItemsInGroup goes through Convert.ToBoolean, so only
                                ' "True" or "False", in any case, is accepted.
                                If groupRet.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(groupRet.IsPrintItemsInGroup))
                                    strInsert = strInsert & ",IsPrintItemsInGroup"
                                    strValue = strValue & ",@IsPrintItemsInGroup"
                                End If
                                ' The group total is stored as given. It is not derived here from
                                ' the group's lines.
                                If groupRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(groupRet.TotalAmount))
                                    strInsert = strInsert & ",TotalAmount"
                                    strValue = strValue & ",@TotalAmount"
                                End If
                                ' As on the lines, custom fields are always listed, with NULL for
                                ' each empty one.
                                If groupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", groupRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField1"
                                strValue = strValue & ",@CustomField1"
                                If groupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", groupRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField2"
                                strValue = strValue & ",@CustomField2"
                                If groupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", groupRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField3"
                                strValue = strValue & ",@CustomField3"
                                If groupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", groupRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField4"
                                strValue = strValue & ",@CustomField4"
                                If groupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", groupRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField5"
                                strValue = strValue & ",@CustomField5"
                                If groupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", groupRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField6"
                                strValue = strValue & ",@CustomField6"
                                If groupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", groupRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField7"
                                strValue = strValue & ",@CustomField7"
                                If groupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", groupRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField8"
                                strValue = strValue & ",@CustomField8"
                                If groupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", groupRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField9"
                                strValue = strValue & ",@CustomField9"
                                If groupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", groupRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField10"
                                strValue = strValue & ",@CustomField10"
                                If groupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", groupRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField11"
                                strValue = strValue & ",@CustomField11"
                                If groupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", groupRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField12"
                                strValue = strValue & ",@CustomField12"
                                If groupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", groupRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField13"
                                strValue = strValue & ",@CustomField13"
                                If groupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", groupRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField14"
                                strValue = strValue & ",@CustomField14"
                                If groupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", groupRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strInsert = strInsert & ",CustomField15"
                                strValue = strValue & ",@CustomField15"
                                ' PARENT_IDKEY and GroupPARENT_IDKEY on the group row are stored
                                ' as the group object carries them, and each is left out when
                                ' empty.
                                If groupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", groupRet.PARENT_IDKEY)
                                    strInsert = strInsert & ",PARENT_IDKEY"
                                    strValue = strValue & ",@PARENT_IDKEY"
                                End If
                                If groupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", groupRet.GroupPARENT_IDKEY)
                                    strInsert = strInsert & ",GroupPARENT_IDKEY"
                                    strValue = strValue & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks no sequence number, and the text form is converted by
                                ' the server.
                                If groupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", groupRet.SeqNum.ToString)
                                    strInsert = strInsert & ",SeqNum"
                                    strValue = strValue & ",@SeqNum"
                                End If

                                ' Built the same way as the line insert. TxnLineID must stay first
                                ' to open both lists.
                                strSQL = strSQL & strInsert & " ) VALUES ( " & strValue & " )"
                                ' The group row is inserted before its old lines are cleared and
                                ' before its own lines are written.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With
                            'Execute the query
                            commandSQL.ExecuteNonQuery()
                            'Close the command
                            commandSQL.Dispose()

                            ' This runs after the group row is inserted and before that group's
                            ' lines, one group at a time. It is keyed by the group's TxnLineID,
                            ' not by the estimate's TxnID, because the group's lines go into
                            ' estimatelineret alongside top-level lines.
                            DeleteChildGroupRecordFromDB("estimatelineret", groupRet.TxnLineID)
                            ' Group lines use the same column rules as top-level lines in the
                            ' previous pass. A column added there must be added here too for group
                            ' lines to carry it.
                            For Each lineRet In groupRet.estimateLineRetList
                                ' Group lines raise no ChildRecordEvent. Progress during a group
                                ' with many lines stays at that group's number.
                                strSQL = ""
                                strInsert = ""
                                strValue = ""
                                ' This is the same table, and the same statement shape, as the
                                ' top-level line insert.
                                strSQL = "INSERT INTO " & "estimatelineret" & " ( "
                                ' A new command for each group line, so no parameter from the
                                ' group row or from an earlier line is carried over.
                                commandSQL = New SqlClient.SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    ' TxnLineID opens both lists, as in the top-level line insert.
                                    If lineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", lineRet.TxnLineID)
                                        strInsert = strInsert & "TxnLineID"
                                        strValue = strValue & "@TxnLineID"
                                    End If

                                    ' The item pair is listed only when non-empty, as for
                                    ' top-level lines.
                                    If lineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", lineRet.ItemRef_ListID)
                                        strInsert = strInsert & ",ItemRef_ListID"
                                        strValue = strValue & ",@ItemRef_ListID"
                                    End If
                                    If lineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", lineRet.ItemRef_FullName)
                                        strInsert = strInsert & ",ItemRef_FullName"
                                        strValue = strValue & ",@ItemRef_FullName"
                                    End If
                                    ' Desc is bracketed because it is a T-SQL keyword.
                                    If lineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", lineRet.Desc)
                                        strInsert = strInsert & ",[Desc]"
                                        strValue = strValue & ",@FooDesc"
                                    End If
                                    ' As in the line pass, an unreadable decimal here abandons
                                    ' this estimate's remaining groups and their lines.
                                    If lineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lineRet.Quantity))
                                        strInsert = strInsert & ",Quantity"
                                        strValue = strValue & ",@Quantity"
                                    End If
                                    If lineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", lineRet.UnitOfMeasure)
                                        strInsert = strInsert & ",UnitOfMeasure"
                                        strValue = strValue & ",@UnitOfMeasure"
                                    End If
                                    If lineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lineRet.OverrideUOMSetRef_ListID)
                                        strInsert = strInsert & ",OverrideUOMSetRef_ListID"
                                        strValue = strValue & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If lineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lineRet.OverrideUOMSetRef_FullName)
                                        strInsert = strInsert & ",OverrideUOMSetRef_FullName"
                                        strValue = strValue & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If lineRet.Rate <> "" Then
                                        ' Rate and RatePercent are separate columns here too, and
                                        ' each is written only when the line supplies it.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lineRet.Rate))
                                        strInsert = strInsert & ",Rate"
                                        strValue = strValue & ",@Rate"
                                    End If
                                    If lineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(lineRet.RatePercent))
                                        strInsert = strInsert & ",RatePercent"
                                        strValue = strValue & ",@RatePercent"
                                    End If
                                    If lineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", lineRet.ClassRef_ListID)
                                        strInsert = strInsert & ",ClassRef_ListID"
                                        strValue = strValue & ",@ClassRef_ListID"
                                    End If
                                    If lineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", lineRet.ClassRef_FullName)
                                        strInsert = strInsert & ",ClassRef_FullName"
                                        strValue = strValue & ",@ClassRef_FullName"
                                    End If
                                    If lineRet.Amount <> "" Then
                                        ' Amount is stored as given, exactly as for top-level
                                        ' lines. It is neither added into nor checked against the
                                        ' group's TotalAmount.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lineRet.Amount))
                                        strInsert = strInsert & ",Amount"
                                        strValue = strValue & ",@Amount"
                                    End If
                                    If lineRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(lineRet.TaxAmount))
                                        strInsert = strInsert & ",TaxAmount"
                                        strValue = strValue & ",@TaxAmount"
                                    End If
                                    If lineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", lineRet.InvSiteRef_ListID)
                                        strInsert = strInsert & ",InvSiteRef_ListID"
                                        strValue = strValue & ",@InvSiteRef_ListID"
                                    End If
                                    If lineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", lineRet.InvSiteRef_FullName)
                                        strInsert = strInsert & ",InvSiteRef_FullName"
                                        strValue = strValue & ",@InvSiteRef_FullName"
                                    End If
                                    If lineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", lineRet.InvSiteLocRef_ListID)
                                        strInsert = strInsert & ",InvSiteLocRef_ListID"
                                        strValue = strValue & ",@InvSiteLocRef_ListID"
                                    End If
                                    If lineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", lineRet.InvSiteLocRef_FullName)
                                        strInsert = strInsert & ",InvSiteLocRef_FullName"
                                        strValue = strValue & ",@InvSiteLocRef_FullName"
                                    End If
                                    If lineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lineRet.SalesTaxCodeRef_ListID)
                                        strInsert = strInsert & ",SalesTaxCodeRef_ListID"
                                        strValue = strValue & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If lineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lineRet.SalesTaxCodeRef_FullName)
                                        strInsert = strInsert & ",SalesTaxCodeRef_FullName"
                                        strValue = strValue & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If lineRet.MarkupRate <> "" Then
                                        .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(lineRet.MarkupRate))
                                        strInsert = strInsert & ",MarkupRate"
                                        strValue = strValue & ",@MarkupRate"
                                    End If
                                    If lineRet.MarkupRatePercent <> "" Then
                                        .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(lineRet.MarkupRatePercent))
                                        strInsert = strInsert & ",MarkupRatePercent"
                                        strValue = strValue & ",@MarkupRatePercent"
                                    End If
                                    ' Other1 and Other2 are plain text, listed only when
                                    ' non-empty.
                                    If lineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", lineRet.Other1)
                                        strInsert = strInsert & ",Other1"
                                        strValue = strValue & ",@Other1"
                                    End If
                                    If lineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", lineRet.Other2)
                                        strInsert = strInsert & ",Other2"
                                        strValue = strValue & ",@Other2"
                                    End If
                                    ' Custom fields are always listed, so each group line names at
                                    ' least these fifteen columns.
                                    If lineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", lineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField1"
                                    strValue = strValue & ",@CustomField1"
                                    If lineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", lineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField2"
                                    strValue = strValue & ",@CustomField2"
                                    If lineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", lineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField3"
                                    strValue = strValue & ",@CustomField3"
                                    If lineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", lineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField4"
                                    strValue = strValue & ",@CustomField4"
                                    If lineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", lineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField5"
                                    strValue = strValue & ",@CustomField5"
                                    If lineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", lineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField6"
                                    strValue = strValue & ",@CustomField6"
                                    If lineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", lineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField7"
                                    strValue = strValue & ",@CustomField7"
                                    If lineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", lineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField8"
                                    strValue = strValue & ",@CustomField8"
                                    If lineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", lineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField9"
                                    strValue = strValue & ",@CustomField9"
                                    If lineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", lineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField10"
                                    strValue = strValue & ",@CustomField10"
                                    If lineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", lineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField11"
                                    strValue = strValue & ",@CustomField11"
                                    If lineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", lineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField12"
                                    strValue = strValue & ",@CustomField12"
                                    If lineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", lineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField13"
                                    strValue = strValue & ",@CustomField13"
                                    If lineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", lineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField14"
                                    strValue = strValue & ",@CustomField14"
                                    If lineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", lineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    strInsert = strInsert & ",CustomField15"
                                    strValue = strValue & ",@CustomField15"
                                    ' PARENT_IDKEY is taken from the line as given, like the group
                                    ' key below.
                                    If lineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", lineRet.PARENT_IDKEY)
                                        strInsert = strInsert & ",PARENT_IDKEY"
                                        strValue = strValue & ",@PARENT_IDKEY"
                                    End If
                                    ' The line's GroupPARENT_IDKEY is written exactly as the line
                                    ' object carries it. This loop never copies anything from
                                    ' groupRet into the line, so the link to the group depends on
                                    ' the value already being set.
                                    If lineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", lineRet.GroupPARENT_IDKEY)
                                        strInsert = strInsert & ",GroupPARENT_IDKEY"
                                        strValue = strValue & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 marks no sequence number, matching the other child
                                    ' inserts.
                                    If lineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", lineRet.SeqNum.ToString)
                                        strInsert = strInsert & ",SeqNum"
                                        strValue = strValue & ",@SeqNum"
                                    End If

                                    ' Same shape as the top-level line insert, so the two
                                    ' statements stay interchangeable for the same table.
                                    strSQL = strSQL & strInsert & " ) VALUES ( " & strValue & " )"
                                    ' Each group line is inserted right after it is built. A
                                    ' failure here leaves this group with the lines that were
                                    ' already inserted.
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = strSQL
                                End With
                                'Execute the query
                                commandSQL.ExecuteNonQuery()
                                'Close the command
                                commandSQL.Dispose()

                            Next

                        Next
                        ' Signals that this estimate's group table, including the lines inside
                        ' each group, is finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure in a group row or in any of its lines ends this estimate's
                        ' group pass. Groups after the failing one are not written for this
                        ' estimate.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & est.TxnID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        ' After logging, the loop moves on to the next estimate's groups. This
                        ' estimate's earlier groups and their lines stay stored.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next
        End If    'gSupportSubTablesPopulate
    End Sub
End Class
