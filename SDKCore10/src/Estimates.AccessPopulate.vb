Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Estimates
#Region "        Populate Table FROM CSV"
    ''' <summary>
    ''' Writes each estimate's header row to the Access estimate table, updating a row that already
    ''' has the TxnID and inserting one otherwise. When gSupportSubTablesPopulate is set, it then
    ''' rewrites the linked transaction, line and line group tables. oConnAccess must already be
    ''' open, because every command executes on it without opening it. An empty list writes nothing
    ''' and raises no events.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _estimateList As List(Of Estimate))
        ' strSQL only ever holds the existence-check query. Every insert, update and child
        ' statement is built in strSQLUpdate instead. The Catch blocks never log strSQL, so
        ' editing the count query changes nothing in the error text.
        Dim strSQL As String = ""
        ' Holds the text of whichever statement is being built, whether update or insert, header
        ' or child. The Catch blocks log it, so it must reflect the statement in progress.
        Dim strSQLUpdate As String = ""
        ' strFields collects the comma-separated column names of whichever INSERT is being built,
        ' whether the header insert or one of the three child inserts. The string lives for the
        ' whole method, across every row and estimate, so each builder empties it before its first
        ' append.
        Dim strFields As String = ""
        ' strValues grows in step with strFields, one placeholder per column. After the TxnID and
        ' TimeCreated blocks both run, strFields is "TxnID,TimeCreated" and strValues is
        ' "@TxnID,@TimeCreated". Joining them later depends on both having the same entries in the
        ' same order.
        Dim strValues As String = ""
        ' Object so that it can take whatever ExecuteScalar returns without a conversion at the
        ' call.
        Dim vCount As Object = 0
        ' Running totals of child rows across the estimates processed so far. They serve as the
        ' second argument of ChildRecordEvent in the child passes.
        Dim totalLinkedTxnCount As Long = 0
        ' Only each estimate's standalone estimateLineRetList is summed here. Lines nested inside
        ' groups are never added, and their inserts raise no ChildRecordEvent. Take two estimates
        ' with 3 and 4 standalone lines, where one of them also holds a group of 5 lines: the
        ' total is 7.
        Dim totalEstimateLineRetCount As Long = 0
        ' Counts group rows only, not the lines inside them. An estimate with two groups of ten
        ' lines each adds 2.
        Dim totalEstimateLineGroupRetCount As Long = 0

        ' Each estimate is wrapped in its own Try, so one bad value or failed statement skips only
        ' that estimate.
        For Each iEst In _estimateList
            ' The Try spans the cancel check, the existence query, the write, RecordEvent and the
            ' running totals. A parse error, a failed statement or a closed connection ends only
            ' this estimate's work. The For Each then takes the next estimate with all shared
            ' strings as the failure left them.
            Try
                ' Cancel is checked before each estimate. Exit Sub leaves the estimates already
                ' written in place and skips all three child-table passes. A run cancelled here
                ' therefore stores header rows with no replaced child rows.
                If gCancel Then
                    ' After CancelEvent, no RecordEvent, ChildTableEvent or ChildRecordEvent is
                    ' raised. gRowsAdded and gRowsUpdated keep the values they had reached.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside the Try leaves the method at once without entering the
                    ' Catch. A cancel is therefore never logged as an error, and the estimate
                    ' whose turn it was is not written at all.
                    Exit Sub
                End If
                ' Cleared per estimate so that a failure before any SQL is built does not log the
                ' previous estimate's statement.
                strSQLUpdate = ""
                ' Raised with the same text for every estimate and before the existence check. It
                ' therefore fires even for an estimate that fails a moment later.
                RaiseEvent StatusEvent("Sending to database: Estimate")
                ' The existence check runs only when gSupportUserDataField is set, when
                ' gAppendData is empty, or when gTableHasRecords is set. When it is skipped,
                ' vCount keeps whatever it held before. It starts at 0, so if the check is skipped
                ' for the whole run, every estimate goes to the insert branch.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' Only TxnID is compared. Two stored rows that share one TxnID give a count of
                    ' 2, which takes the update branch exactly as 1 does. The update's WHERE TxnID
                    ' then rewrites both rows with the same values.
                    strSQL = "SELECT COUNT(*) FROM estimate WHERE TxnID = @TxnID"
                    ' commandAccess is not declared in this method. Each statement below assigns a
                    ' new command to it, replacing the previous reference. The count and the write
                    ' that follows both run on oConnAccess, one after the other.
                    commandAccess = New OleDbCommand(strSQL, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string so that the parameter always
                    ' carries a value. Such an estimate then matches only rows whose TxnID is
                    ' empty.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(iEst.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row. COUNT(*) always
                    ' yields exactly one row, so vCount is a number, 0 when no row matches.
                    vCount = commandAccess.ExecuteScalar
                End If
                ' vCount is an Object, so this comparison is late bound. Any count above zero
                ' takes the update branch. If the same TxnID appears twice in the list while the
                ' check runs, the second copy updates the row the first copy inserted.
                If vCount > 0 Then
                    'update code
                    strSQLUpdate = "UPDATE estimate Set "
                    ' A fresh command is built for each write, so no parameters carry over from
                    ' the count query or from the previous estimate.
                    commandAccess = New OleDbCommand
                    ' OleDbCommand with CommandType.Text matches parameters to placeholders by
                    ' position, not by name. Every AddWithValue below must therefore run in the
                    ' same order in which its placeholder is appended to strSQLUpdate. Each block
                    ' keeps the two steps side by side. The @ names are only labels, so moving a
                    ' parameter without its SET fragment shifts every later value into the wrong
                    ' column.
                    With commandAccess
                        ' A new OleDbCommand starts with an empty Parameters collection, so it is
                        ' still empty after Clear. The first AddWithValue below therefore lands at
                        ' position 0, matching the first placeholder in the SET list.
                        .Parameters.Clear()
                        ' TimeCreated is the only SET column appended without a leading comma;
                        ' every later fragment begins with a comma and relies on something before
                        ' it. Fifty-five columns are written on every update. With all seventeen
                        ' optional values present, the SET list has 72 columns and the command
                        ' binds 73 parameters, counting @TxnID.
                        If iEst.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture, so day
                            ' and month order depends on the machine's regional settings. Text
                            ' that cannot be read throws FormatException. That exception lands in
                            ' the Catch below, and this estimate is logged and skipped while the
                            ' loop continues.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(iEst.TimeCreated))
                            ' When TimeCreated is empty this block adds nothing. The first
                            ' fragment appended then begins with a comma, as in "UPDATE estimate
                            ' Set ,TimeModified=@TimeModified". The Replace after the last SET
                            ' column removes that comma.
                            strSQLUpdate = strSQLUpdate & "TimeCreated=@TimeCreated"
                        End If
                        ' Dates, numbers, booleans and EditSequence are written only when the
                        ' source has text. An empty value leaves the stored column untouched
                        ' instead of nulling it. This is the opposite of the reference and address
                        ' columns, which are always written.
                        If iEst.TimeModified <> "" Then
                            ' The value is converted inside the AddWithValue call, so a
                            ' TimeModified that fails to parse throws before its fragment is
                            ' appended. The statement in the error log then ends at the column
                            ' before it.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(iEst.TimeModified))
                            strSQLUpdate = strSQLUpdate & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as the text it arrives as, with no conversion, so
                        ' this block never throws. Only the database can reject the value, and it
                        ' does so when ExecuteNonQuery runs.
                        If iEst.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", iEst.EditSequence)
                            strSQLUpdate = strSQLUpdate & ",EditSequence=@EditSequence"
                        End If
                        If iEst.TxnNumber <> "" Then
                            ' Int32.Parse accepts only a whole number that fits in 32 bits. "12.0"
                            ' throws FormatException and "3000000000" throws OverflowException,
                            ' and either one skips the whole estimate through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(iEst.TxnNumber))
                            ' The parameter holds an Int32, so AddWithValue gives it an integer
                            ' OleDb type. Leading zeros and surrounding spaces are dropped, so "
                            ' 007 " is sent as 7, and "-5" is accepted as -5.
                            strSQLUpdate = strSQLUpdate & ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference, address, memo and custom columns are written on every update.
                        ' An empty source value stores DBNull, so a value cleared in the source is
                        ' cleared here too. The SET fragment sits outside the If because both
                        ' branches add a parameter, and the column must appear exactly once either
                        ' way.
                        If iEst.CustomerRef_ListID <> "" Then
                            ' In VB, string <> "" treats Nothing as equal to "", so a Nothing
                            ' reference takes the DBNull branch here just like an empty string. A
                            ' value made only of spaces is not empty and is written as those
                            ' spaces.
                            .Parameters.AddWithValue("@CustomerRef_ListID", iEst.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which OleDb sends as SQL NULL. The
                            ' stored column is emptied rather than left as it was.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' Every fragment from here on starts with a comma. CustomerRef_ListID is
                        ' always appended, so the SET list is never empty, even when every
                        ' optional value is missing.
                        strSQLUpdate = strSQLUpdate & ",CustomerRef_ListID=@CustomerRef_ListID"
                        If iEst.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", iEst.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' The ListID and FullName of each reference pair are tested separately. A
                        ' source that has only ClassRef_FullName stores that name and sets
                        ' ClassRef_ListID to NULL, and the reverse case works the same way.
                        If iEst.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", iEst.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ClassRef_ListID=@ClassRef_ListID"
                        If iEst.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", iEst.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ClassRef_FullName=@ClassRef_FullName"
                        If iEst.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", iEst.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",TemplateRef_ListID=@TemplateRef_ListID"
                        If iEst.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", iEst.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' TxnDate is optional on update: an empty TxnDate keeps the stored date.
                        ' An empty RefNumber just below, by contrast, stores NULL. The two kinds
                        ' of column alternate through the list, and each keeps its own rule.
                        If iEst.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(iEst.TxnDate))
                            strSQLUpdate = strSQLUpdate & ",TxnDate=@TxnDate"
                        End If
                        If iEst.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", iEst.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",RefNumber=@RefNumber"
                        ' The ten BillAddress columns run Addr1 to Addr5, then City, State,
                        ' PostalCode, Country and Note, and the ShipAddress columns below repeat
                        ' that order. All twenty are written on every update, so twenty of the
                        ' fixed SET columns come from the two addresses.
                        If iEst.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", iEst.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Addr1=@BillAddress_Addr1"
                        If iEst.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", iEst.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Addr2=@BillAddress_Addr2"
                        If iEst.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", iEst.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Addr3=@BillAddress_Addr3"
                        If iEst.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", iEst.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Addr4=@BillAddress_Addr4"
                        If iEst.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", iEst.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Addr5=@BillAddress_Addr5"
                        If iEst.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", iEst.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_City=@BillAddress_City"
                        If iEst.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", iEst.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_State=@BillAddress_State"
                        If iEst.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", iEst.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If iEst.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", iEst.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Country=@BillAddress_Country"
                        If iEst.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", iEst.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",BillAddress_Note=@BillAddress_Note"
                        If iEst.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", iEst.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If iEst.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", iEst.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If iEst.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", iEst.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If iEst.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", iEst.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If iEst.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", iEst.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If iEst.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", iEst.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_City=@ShipAddress_City"
                        If iEst.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", iEst.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_State=@ShipAddress_State"
                        If iEst.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", iEst.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If iEst.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", iEst.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Country=@ShipAddress_Country"
                        If iEst.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", iEst.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ShipAddress_Note=@ShipAddress_Note"
                        If iEst.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' case and with surrounding spaces. "1", "0", "Y" or "N" throw
                            ' FormatException and skip the estimate.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(iEst.IsActive))
                            ' IsActive is bound as a Boolean, which AddWithValue maps to the OleDb
                            ' Boolean type. An empty value leaves the stored flag as it was.
                            strSQLUpdate = strSQLUpdate & ",IsActive=@IsActive"
                        End If
                        ' PONumber is text and is always written, so an empty PONumber sets the
                        ' stored one to NULL.
                        If iEst.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", iEst.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",PONumber=@PONumber"
                        ' The TermsRef pair follows the reference rule: both columns are written
                        ' every time, with NULL for an empty value.
                        If iEst.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", iEst.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",TermsRef_ListID=@TermsRef_ListID"
                        If iEst.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", iEst.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",TermsRef_FullName=@TermsRef_FullName"
                        ' DueDate follows the TxnDate rule. It is parsed with the current culture
                        ' when present and left untouched when empty.
                        If iEst.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(iEst.DueDate))
                            strSQLUpdate = strSQLUpdate & ",DueDate=@DueDate"
                        End If
                        If iEst.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", iEst.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        If iEst.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", iEst.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        ' FOB is free text. It is written on every update and stored exactly as
                        ' given.
                        If iEst.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", iEst.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",FOB=@FOB"
                        If iEst.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the current culture. Under a culture whose
                            ' decimal separator is a period, "1,5" is read as 15 because the comma
                            ' counts as a thousands separator. Under a culture with a comma
                            ' separator, the same text is read as 1.5.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(iEst.Subtotal))
                            strSQLUpdate = strSQLUpdate & ",Subtotal=@Subtotal"
                        End If
                        If iEst.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", iEst.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If iEst.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", iEst.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        If iEst.SalesTaxPercentage <> "" Then
                            ' SalesTaxPercentage is parsed as a plain decimal number. Text with a
                            ' percent sign, such as "8.25%", throws FormatException and skips the
                            ' whole estimate, while "8.25" is stored as 8.25.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(iEst.SalesTaxPercentage))
                            strSQLUpdate = strSQLUpdate & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If iEst.SalesTaxTotal <> "" Then
                            ' SalesTaxTotal accepts no currency symbol under NumberStyles.Number,
                            ' which Convert.ToDecimal uses. "$12.00" throws, while "12.00" is sent
                            ' as the decimal 12.00 with both places kept.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(iEst.SalesTaxTotal))
                            strSQLUpdate = strSQLUpdate & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If iEst.TotalAmount <> "" Then
                            ' A thousands separator is accepted. Under a culture whose decimal
                            ' separator is a period, "1,234.5" becomes 1234.5.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(iEst.TotalAmount))
                            strSQLUpdate = strSQLUpdate & ",TotalAmount=@TotalAmount"
                        End If
                        ' The CurrencyRef pair is always written, but ExchangeRate after it is
                        ' optional. An estimate with an empty currency and an empty rate therefore
                        ' nulls the stored currency reference and keeps the stored rate.
                        If iEst.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", iEst.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If iEst.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", iEst.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If iEst.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(iEst.ExchangeRate))
                            strSQLUpdate = strSQLUpdate & ",ExchangeRate=@ExchangeRate"
                        End If
                        If iEst.TotalAmountInHomeCurrency <> "" Then
                            ' TotalAmountInHomeCurrency is written on its own. The code never
                            ' computes it from ExchangeRate and TotalAmount, so all three are
                            ' stored exactly as the source gives them.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(iEst.TotalAmountInHomeCurrency))
                            strSQLUpdate = strSQLUpdate & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If iEst.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", iEst.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is a reserved word in Access SQL, so the column name is bracketed.
                        ' The parameter is named @FooMemo. Because binding is positional, its name
                        ' only has to sit in the same place as its placeholder.
                        strSQLUpdate = strSQLUpdate & ",[Memo]=@FooMemo"
                        If iEst.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", iEst.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        If iEst.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", iEst.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        ' IsToBeEmailed, like IsTaxIncluded below and IsActive above, is skipped
                        ' on update when empty. Through this branch a stored flag can be changed
                        ' to True or False but never set back to NULL.
                        If iEst.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(iEst.IsToBeEmailed))
                            strSQLUpdate = strSQLUpdate & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If iEst.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(iEst.IsTaxIncluded))
                            strSQLUpdate = strSQLUpdate & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' Unlike the other text columns, ExternalGUID is written only when
                        ' non-empty. An empty ExternalGUID on an update never clears the value
                        ' already stored.
                        If iEst.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", iEst.ExternalGUID)
                            strSQLUpdate = strSQLUpdate & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom fields are written on every update. An estimate whose
                        ' custom fields are all empty therefore sets all fifteen stored values to
                        ' NULL.
                        If iEst.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", iEst.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField1=@CustomField1"
                        If iEst.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", iEst.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField2=@CustomField2"
                        If iEst.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", iEst.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField3=@CustomField3"
                        If iEst.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", iEst.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField4=@CustomField4"
                        If iEst.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", iEst.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField5=@CustomField5"
                        If iEst.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", iEst.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField6=@CustomField6"
                        If iEst.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", iEst.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField7=@CustomField7"
                        If iEst.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", iEst.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField8=@CustomField8"
                        If iEst.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", iEst.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField9=@CustomField9"
                        If iEst.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", iEst.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField10=@CustomField10"
                        If iEst.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", iEst.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField11=@CustomField11"
                        If iEst.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", iEst.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField12=@CustomField12"
                        If iEst.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", iEst.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField13=@CustomField13"
                        If iEst.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", iEst.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField14=@CustomField14"
                        If iEst.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", iEst.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strSQLUpdate = strSQLUpdate & ",CustomField15=@CustomField15"
                        ' UserData follows the optional pattern: it is set only when the estimate
                        ' carries a value, so an empty one keeps what the row already has.
                        If iEst.UserData <> "" Then
                            ' UserData is the last SET column. With it present the SET list ends
                            ' ",UserData=@UserData", and @TxnID follows as the next parameter.
                            .Parameters.AddWithValue("@UserData", iEst.UserData)
                            strSQLUpdate = strSQLUpdate & ",UserData=@UserData"
                        End If
                        ' The Replace matters only when TimeCreated was empty. With TimeCreated
                        ' empty and TimeModified set, "UPDATE estimate Set
                        ' ,TimeModified=@TimeModified,..." becomes "UPDATE estimate Set
                        ' TimeModified=@TimeModified,...". When TimeCreated is present the pattern
                        ' never occurs and the text is unchanged. The parameter list needs no
                        ' change, because no parameter was added for the missing column.
                        strSQLUpdate = strSQLUpdate.Replace("UPDATE estimate Set ,", "UPDATE estimate Set ")
                        ' @TxnID is added last because its placeholder sits in the WHERE clause,
                        ' after every SET placeholder. Under positional binding, adding it
                        ' anywhere earlier would bind the id to a SET column and leave the WHERE
                        ' with some other value.
                        If iEst.TxnID <> "" Then
                            ' @TxnID is the last parameter, at the index equal to the number of
                            ' SET parameters. That index is 72 when every optional value is
                            ' present and 55 when none is.
                            .Parameters.AddWithValue("@TxnID", iEst.TxnID)
                            strSQLUpdate = strSQLUpdate & " WHERE TxnID=@TxnID"
                        End If
                        ' The connection is attached after the parameters are built.
                        ' ExecuteNonQuery uses oConnAccess in whatever state it is in and does not
                        ' open it.
                        .Connection = oConnAccess
                        ' CommandType.Text sends the string as SQL. Access reads each "@name" as a
                        ' parameter marker and fills the markers from the collection in order.
                        .CommandType = CommandType.Text
                        .CommandText = strSQLUpdate
                    End With

                    ' The update runs only after the command text and all of its parameters are in
                    ' place. gRowsUpdated grows only when ExecuteNonQuery returns without
                    ' throwing.
                    commandAccess.ExecuteNonQuery()
                    ' Disposing the command releases it. The connection stays open for the next
                    ' estimate and for the child passes.
                    commandAccess.Dispose()
                    ' The value ExecuteNonQuery returns is discarded, so an update counts as one
                    ' whether it matched zero, one or several rows.
                    gRowsUpdated += 1
                Else
                    ' Both lists are cleared per estimate. They are concatenated into the final
                    ' statement and would otherwise carry the previous estimate's columns.
                    strFields = ""
                    strValues = ""
                    'insert Code
                    strSQLUpdate = "INSERT INTO estimate ( "
                    ' Like the update, the insert gets its own new command, so none of the count
                    ' query's parameters remain.
                    commandAccess = New OleDbCommand
                    ' The positional rule from the update applies here as well. strFields,
                    ' strValues and the parameter collection grow together, one entry per included
                    ' column, so the Nth placeholder in VALUES receives the Nth parameter added. A
                    ' block that appends a column but skips its parameter, or the reverse,
                    ' misaligns every column after it.
                    With commandAccess
                        ' The collection starts empty, so the Nth AddWithValue below fills the Nth
                        ' placeholder in strValues.
                        .Parameters.Clear()
                        ' TxnID is the only insert column appended without a leading comma. Every
                        ' later column begins with one, so TxnID must stay the first block in both
                        ' strFields and strValues.
                        If iEst.TxnID <> "" Then
                            ' The TxnID written here is the value the existence check and the
                            ' update's WHERE compare against. The child passes also hand the same
                            ' estimate TxnID to DeleteChildRecordFromDB.
                            .Parameters.AddWithValue("@TxnID", iEst.TxnID)
                            strFields = strFields & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If
                        If iEst.TimeCreated <> "" Then
                            ' Parse failures in this branch happen before the lists are joined
                            ' onto strSQLUpdate. The Catch then logs only "INSERT INTO estimate (
                            ' " followed by the message, because strFields and strValues are never
                            ' logged.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(iEst.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If iEst.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(iEst.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If iEst.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", iEst.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If iEst.TxnNumber <> "" Then
                            ' TxnNumber is parsed with Int32.Parse, as on update, so the same text
                            ' is accepted or rejected in both branches.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(iEst.TxnNumber))
                            strFields = strFields & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If
                        ' On insert, an empty value leaves the column out of the list entirely
                        ' rather than sending DBNull. The column then receives whatever default
                        ' the estimate table defines. Only the fifteen custom fields are always
                        ' listed.
                        If iEst.CustomerRef_ListID <> "" Then
                            ' Empty reference values are left out rather than nulled, so the
                            ' parameter count depends on the data. An estimate with
                            ' CustomerRef_ListID and CustomerRef_FullName both empty sends two
                            ' parameters fewer than one with both set.
                            .Parameters.AddWithValue("@CustomerRef_ListID", iEst.CustomerRef_ListID)
                            strFields = strFields & ",CustomerRef_ListID"
                            strValues = strValues & ",@CustomerRef_ListID"
                        End If
                        If iEst.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", iEst.CustomerRef_FullName)
                            strFields = strFields & ",CustomerRef_FullName"
                            strValues = strValues & ",@CustomerRef_FullName"
                        End If
                        If iEst.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", iEst.ClassRef_ListID)
                            strFields = strFields & ",ClassRef_ListID"
                            strValues = strValues & ",@ClassRef_ListID"
                        End If
                        If iEst.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", iEst.ClassRef_FullName)
                            strFields = strFields & ",ClassRef_FullName"
                            strValues = strValues & ",@ClassRef_FullName"
                        End If
                        If iEst.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", iEst.TemplateRef_ListID)
                            strFields = strFields & ",TemplateRef_ListID"
                            strValues = strValues & ",@TemplateRef_ListID"
                        End If
                        If iEst.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", iEst.TemplateRef_FullName)
                            strFields = strFields & ",TemplateRef_FullName"
                            strValues = strValues & ",@TemplateRef_FullName"
                        End If
                        If iEst.TxnDate <> "" Then
                            ' Dates on insert go through the same Convert.ToDateTime as on update,
                            ' so an estimate's text parses the same way whichever branch it takes.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(iEst.TxnDate))
                            strFields = strFields & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If
                        If iEst.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", iEst.RefNumber)
                            strFields = strFields & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If
                        ' The twenty address columns are added one by one. An estimate with only
                        ' BillAddress_Addr1 and BillAddress_City set adds just two of them.
                        If iEst.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", iEst.BillAddress_Addr1)
                            strFields = strFields & ",BillAddress_Addr1"
                            strValues = strValues & ",@BillAddress_Addr1"
                        End If
                        If iEst.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", iEst.BillAddress_Addr2)
                            strFields = strFields & ",BillAddress_Addr2"
                            strValues = strValues & ",@BillAddress_Addr2"
                        End If
                        If iEst.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", iEst.BillAddress_Addr3)
                            strFields = strFields & ",BillAddress_Addr3"
                            strValues = strValues & ",@BillAddress_Addr3"
                        End If
                        If iEst.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", iEst.BillAddress_Addr4)
                            strFields = strFields & ",BillAddress_Addr4"
                            strValues = strValues & ",@BillAddress_Addr4"
                        End If
                        If iEst.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", iEst.BillAddress_Addr5)
                            strFields = strFields & ",BillAddress_Addr5"
                            strValues = strValues & ",@BillAddress_Addr5"
                        End If
                        If iEst.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", iEst.BillAddress_City)
                            strFields = strFields & ",BillAddress_City"
                            strValues = strValues & ",@BillAddress_City"
                        End If
                        If iEst.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", iEst.BillAddress_State)
                            strFields = strFields & ",BillAddress_State"
                            strValues = strValues & ",@BillAddress_State"
                        End If
                        If iEst.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", iEst.BillAddress_PostalCode)
                            strFields = strFields & ",BillAddress_PostalCode"
                            strValues = strValues & ",@BillAddress_PostalCode"
                        End If
                        If iEst.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", iEst.BillAddress_Country)
                            strFields = strFields & ",BillAddress_Country"
                            strValues = strValues & ",@BillAddress_Country"
                        End If
                        If iEst.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", iEst.BillAddress_Note)
                            strFields = strFields & ",BillAddress_Note"
                            strValues = strValues & ",@BillAddress_Note"
                        End If
                        If iEst.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", iEst.ShipAddress_Addr1)
                            strFields = strFields & ",ShipAddress_Addr1"
                            strValues = strValues & ",@ShipAddress_Addr1"
                        End If
                        If iEst.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", iEst.ShipAddress_Addr2)
                            strFields = strFields & ",ShipAddress_Addr2"
                            strValues = strValues & ",@ShipAddress_Addr2"
                        End If
                        If iEst.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", iEst.ShipAddress_Addr3)
                            strFields = strFields & ",ShipAddress_Addr3"
                            strValues = strValues & ",@ShipAddress_Addr3"
                        End If
                        If iEst.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", iEst.ShipAddress_Addr4)
                            strFields = strFields & ",ShipAddress_Addr4"
                            strValues = strValues & ",@ShipAddress_Addr4"
                        End If
                        If iEst.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", iEst.ShipAddress_Addr5)
                            strFields = strFields & ",ShipAddress_Addr5"
                            strValues = strValues & ",@ShipAddress_Addr5"
                        End If
                        If iEst.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", iEst.ShipAddress_City)
                            strFields = strFields & ",ShipAddress_City"
                            strValues = strValues & ",@ShipAddress_City"
                        End If
                        If iEst.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", iEst.ShipAddress_State)
                            strFields = strFields & ",ShipAddress_State"
                            strValues = strValues & ",@ShipAddress_State"
                        End If
                        If iEst.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", iEst.ShipAddress_PostalCode)
                            strFields = strFields & ",ShipAddress_PostalCode"
                            strValues = strValues & ",@ShipAddress_PostalCode"
                        End If
                        If iEst.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", iEst.ShipAddress_Country)
                            strFields = strFields & ",ShipAddress_Country"
                            strValues = strValues & ",@ShipAddress_Country"
                        End If
                        If iEst.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", iEst.ShipAddress_Note)
                            strFields = strFields & ",ShipAddress_Note"
                            strValues = strValues & ",@ShipAddress_Note"
                        End If
                        If iEst.IsActive <> "" Then
                            ' IsActive goes through Convert.ToBoolean here too, so "Yes" fails on
                            ' insert just as it does on update.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(iEst.IsActive))
                            strFields = strFields & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If iEst.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", iEst.PONumber)
                            strFields = strFields & ",PONumber"
                            strValues = strValues & ",@PONumber"
                        End If
                        If iEst.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", iEst.TermsRef_ListID)
                            strFields = strFields & ",TermsRef_ListID"
                            strValues = strValues & ",@TermsRef_ListID"
                        End If
                        If iEst.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", iEst.TermsRef_FullName)
                            strFields = strFields & ",TermsRef_FullName"
                            strValues = strValues & ",@TermsRef_FullName"
                        End If
                        If iEst.DueDate <> "" Then
                            ' DueDate, like TxnDate, is left out of the insert when empty.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(iEst.DueDate))
                            strFields = strFields & ",DueDate"
                            strValues = strValues & ",@DueDate"
                        End If
                        If iEst.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", iEst.SalesRepRef_ListID)
                            strFields = strFields & ",SalesRepRef_ListID"
                            strValues = strValues & ",@SalesRepRef_ListID"
                        End If
                        If iEst.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", iEst.SalesRepRef_FullName)
                            strFields = strFields & ",SalesRepRef_FullName"
                            strValues = strValues & ",@SalesRepRef_FullName"
                        End If
                        If iEst.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", iEst.FOB)
                            strFields = strFields & ",FOB"
                            strValues = strValues & ",@FOB"
                        End If
                        If iEst.Subtotal <> "" Then
                            ' Subtotal and the other money columns are sent as Decimal values,
                            ' which AddWithValue maps to the OleDb Decimal type.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(iEst.Subtotal))
                            strFields = strFields & ",Subtotal"
                            strValues = strValues & ",@Subtotal"
                        End If
                        If iEst.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", iEst.ItemSalesTaxRef_ListID)
                            strFields = strFields & ",ItemSalesTaxRef_ListID"
                            strValues = strValues & ",@ItemSalesTaxRef_ListID"
                        End If
                        If iEst.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", iEst.ItemSalesTaxRef_FullName)
                            strFields = strFields & ",ItemSalesTaxRef_FullName"
                            strValues = strValues & ",@ItemSalesTaxRef_FullName"
                        End If
                        If iEst.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(iEst.SalesTaxPercentage))
                            strFields = strFields & ",SalesTaxPercentage"
                            strValues = strValues & ",@SalesTaxPercentage"
                        End If
                        If iEst.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(iEst.SalesTaxTotal))
                            strFields = strFields & ",SalesTaxTotal"
                            strValues = strValues & ",@SalesTaxTotal"
                        End If
                        If iEst.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(iEst.TotalAmount))
                            strFields = strFields & ",TotalAmount"
                            strValues = strValues & ",@TotalAmount"
                        End If
                        If iEst.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", iEst.CurrencyRef_ListID)
                            strFields = strFields & ",CurrencyRef_ListID"
                            strValues = strValues & ",@CurrencyRef_ListID"
                        End If
                        If iEst.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", iEst.CurrencyRef_FullName)
                            strFields = strFields & ",CurrencyRef_FullName"
                            strValues = strValues & ",@CurrencyRef_FullName"
                        End If
                        If iEst.ExchangeRate <> "" Then
                            ' "0" is not empty, so an ExchangeRate of "0" is parsed and stored as
                            ' 0 rather than left out.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(iEst.ExchangeRate))
                            strFields = strFields & ",ExchangeRate"
                            strValues = strValues & ",@ExchangeRate"
                        End If
                        If iEst.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(iEst.TotalAmountInHomeCurrency))
                            strFields = strFields & ",TotalAmountInHomeCurrency"
                            strValues = strValues & ",@TotalAmountInHomeCurrency"
                        End If
                        If iEst.Memo <> "" Then
                            ' Memo is optional on insert but always written on update. An empty
                            ' Memo therefore gets the table's default on insert and NULL on
                            ' update.
                            .Parameters.AddWithValue("@FooMemo", iEst.Memo)
                            ' Memo is bracketed here for the same reason as in the update. Leaving
                            ' out the brackets makes the INSERT fail to parse.
                            strFields = strFields & ",[Memo]"
                            strValues = strValues & ",@FooMemo"
                        End If
                        If iEst.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", iEst.CustomerMsgRef_ListID)
                            strFields = strFields & ",CustomerMsgRef_ListID"
                            strValues = strValues & ",@CustomerMsgRef_ListID"
                        End If
                        If iEst.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", iEst.CustomerMsgRef_FullName)
                            strFields = strFields & ",CustomerMsgRef_FullName"
                            strValues = strValues & ",@CustomerMsgRef_FullName"
                        End If
                        If iEst.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(iEst.IsToBeEmailed))
                            strFields = strFields & ",IsToBeEmailed"
                            strValues = strValues & ",@IsToBeEmailed"
                        End If
                        If iEst.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(iEst.IsTaxIncluded))
                            strFields = strFields & ",IsTaxIncluded"
                            strValues = strValues & ",@IsTaxIncluded"
                        End If
                        If iEst.ExternalGUID <> "" Then
                            ' ExternalGUID is taken as text with no format check, so any non-empty
                            ' string is inserted.
                            .Parameters.AddWithValue("@ExternalGUID", iEst.ExternalGUID)
                            strFields = strFields & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If
                        ' CustSalesTaxCodeRef_ListID, CustSalesTaxCodeRef_FullName and Other have
                        ' blocks only in the insert. The update branch never writes them, so an
                        ' existing row keeps the values it was inserted with.
                        If iEst.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", iEst.CustSalesTaxCodeRef_ListID)
                            strFields = strFields & ",CustSalesTaxCodeRef_ListID"
                            strValues = strValues & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If iEst.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", iEst.CustSalesTaxCodeRef_FullName)
                            strFields = strFields & ",CustSalesTaxCodeRef_FullName"
                            strValues = strValues & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If iEst.Other <> "" Then
                            ' Other is plain text and is listed only when it is non-empty.
                            .Parameters.AddWithValue("@Other", iEst.Other)
                            strFields = strFields & ",Other"
                            strValues = strValues & ",@Other"
                        End If
                        ' The custom fields are always listed, with DBNull for an empty value. An
                        ' estimate carrying only a TxnID therefore still inserts 16 columns with
                        ' 16 parameters: TxnID plus CustomField1 to CustomField15.
                        If iEst.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", iEst.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column and its placeholder are appended outside the If. CustomField1
                        ' therefore always takes exactly one slot in each list and one parameter,
                        ' whatever its value.
                        strFields = strFields & ",CustomField1"
                        strValues = strValues & ",@CustomField1"
                        If iEst.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", iEst.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField2"
                        strValues = strValues & ",@CustomField2"
                        If iEst.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", iEst.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField3"
                        strValues = strValues & ",@CustomField3"
                        If iEst.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", iEst.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField4"
                        strValues = strValues & ",@CustomField4"
                        If iEst.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", iEst.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField5"
                        strValues = strValues & ",@CustomField5"
                        If iEst.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", iEst.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField6"
                        strValues = strValues & ",@CustomField6"
                        If iEst.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", iEst.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField7"
                        strValues = strValues & ",@CustomField7"
                        If iEst.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", iEst.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField8"
                        strValues = strValues & ",@CustomField8"
                        If iEst.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", iEst.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField9"
                        strValues = strValues & ",@CustomField9"
                        If iEst.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", iEst.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField10"
                        strValues = strValues & ",@CustomField10"
                        If iEst.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", iEst.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField11"
                        strValues = strValues & ",@CustomField11"
                        If iEst.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", iEst.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField12"
                        strValues = strValues & ",@CustomField12"
                        If iEst.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", iEst.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField13"
                        strValues = strValues & ",@CustomField13"
                        If iEst.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", iEst.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField14"
                        strValues = strValues & ",@CustomField14"
                        If iEst.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", iEst.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strFields = strFields & ",CustomField15"
                        strValues = strValues & ",@CustomField15"
                        If iEst.UserData <> "" Then
                            ' With UserData present the lists end ",CustomField15,UserData" and
                            ' ",@CustomField15,@UserData". Without it they end at CustomField15.
                            .Parameters.AddWithValue("@UserData", iEst.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If
                        ' The finished text has the form "INSERT INTO estimate (
                        ' TxnID,TimeCreated,CustomField1,... ) VALUES (
                        ' @TxnID,@TimeCreated,@CustomField1,... )". The two lists are built in the
                        ' same order and so hold the same number of entries.
                        strSQLUpdate = strSQLUpdate & strFields & " ) VALUES ( " & strValues & " )"
                        ' As with the update, the command runs on oConnAccess without opening it.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQLUpdate
                    End With
                    ' gRowsAdded counts only inserts that completed. A failed insert goes to the
                    ' Catch before this counter moves.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Like gRowsUpdated, this counts statements that completed, not the row count
                    ' ExecuteNonQuery reports.
                    gRowsAdded += 1
                End If
                ' Progress is reported as added plus updated against gtotalRecord. Estimates that
                ' failed are never counted, so a run with failures ends below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These running totals grow only for estimates whose header write succeeded,
                ' because a throw skips these lines. They are passed as the second argument of
                ' ChildRecordEvent in the child passes.
                totalLinkedTxnCount += iEst.linkedTxnList.Count
                ' Only the standalone list is added here. Each group's nested lines sit in the
                ' group's own estimateLineRetList and never reach this total.
                totalEstimateLineRetCount += iEst.estimateLineRetList.Count
                totalEstimateLineGroupRetCount += iEst.estimateLineGroupRetList.Count
            Catch ex As Exception
                ' The log carries whatever SQL text was built before the failure. strSQLUpdate is
                ' emptied at the top of each estimate, so a failure in the count query logs empty
                ' SQL. A Nothing TxnID concatenates as an empty string.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & iEst.TxnID & ". " & strSQLUpdate & " " & ex.Message, gMyName, False)
                ' Each failed estimate records one error and the loop continues. An empty or
                ' closed connection therefore yields one error per estimate rather than a single
                ' stop.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next iEst

        ' Child rows are written only after every header row has been processed. They are written
        ' in three separate passes over the whole list: linked transactions, then lines, then line
        ' groups. Each pass checks cancel and deletes before it inserts. The passes run for every
        ' estimate, including those whose header insert or update failed.
        If gSupportSubTablesPopulate Then
            ' iC is shared by all three passes. It is reset to 0 before each estimate's rows, so
            ' it counts rows within one estimate and one table, never across estimates.
            Dim iC As Long = 0

            ' All three passes walk the same _estimateList in the same order. Every estimate's
            ' linked transactions are written before any estimate's standalone lines, and all
            ' standalone lines before any group.
            For Each iEst In _estimateList
                ' An estimate with no linked transactions is skipped entirely.
                ' DeleteChildRecordFromDB is not called for it, so any linkedtxnret rows already
                ' stored for that TxnID stay as they are.
                If iEst.linkedTxnList.Count > 0 Then
                    ' A single Try covers the delete and every insert for this estimate. A failure
                    ' on any row stops the estimate's remaining rows, while the delete and the
                    ' rows already inserted stay. The outer loop then moves on to the next
                    ' estimate.
                    Try
                        ' Cancel is checked once per estimate in each child pass, not per row, and
                        ' only for estimates whose list has entries. A cancel requested while one
                        ' estimate's rows are being inserted takes effect at the next estimate
                        ' that has rows.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips every later pass. A cancel during the line
                            ' pass leaves linked transactions written for every estimate, lines
                            ' for the estimates reached so far, and no groups.
                            Exit Sub
                        End If
                        ' The estimate's existing linkedtxnret rows are cleared first, so the
                        ' inserts that follow become its full set and a repeat run does not stack
                        ' duplicates.
                        DeleteChildRecordFromDB("linkedtxnret", iEst.TxnID)
                        ' The ChildTableEvent("") that closes this pair is raised only when all of
                        ' this estimate's linked transactions are written. If one fails, the Catch
                        ' runs instead and no closing event follows.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' Raised once per estimate that has linked transactions, not once per row.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' iC is reset after the delete, so the first ChildRecordEvent of each
                        ' estimate carries 1.
                        iC = 0
                        For Each iLinkedTxn In iEst.linkedTxnList
                            ' An estimate with three linked transactions raises ChildRecordEvent
                            ' with 1, 2 and 3 as its first argument. The second argument is the
                            ' same running total each time.
                            iC += 1
                            ' iC restarts at 1 for each estimate. The second argument is the
                            ' running total built in the header loop.
                            RaiseEvent ChildRecordEvent(iC, totalLinkedTxnCount)
                            ' Cleared for every row, since each linked transaction gets its own
                            ' INSERT built from only its non-empty values.
                            strFields = ""
                            strValues = ""
                            'insert Code
                            strSQLUpdate = "INSERT INTO linkedtxnret ( "
                            ' A new command for each row, so no parameters carry over from the
                            ' previous linked transaction.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                ' Each row's parameters start again at position 0.
                                .Parameters.Clear()
                                ' This TxnID belongs to the linked transaction and is read from
                                ' iLinkedTxn, not taken from the estimate. In this pass the
                                ' estimate's TxnID is used only by the delete.
                                If iLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", iLinkedTxn.TxnID)
                                    strFields = strFields & "TxnID"
                                    strValues = strValues & "@TxnID"
                                End If
                                ' TxnType is stored as the text given, as is LinkType below.
                                ' Neither is checked against any list of values.
                                If iLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", iLinkedTxn.TxnType)
                                    strFields = strFields & ",TxnType"
                                    strValues = strValues & ",@TxnType"
                                End If
                                If iLinkedTxn.TxnDate <> "" Then
                                    ' The linked transaction's date goes through the same
                                    ' culture-dependent Convert.ToDateTime as the header dates. A
                                    ' bad value stops this estimate's remaining linked
                                    ' transactions.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(iLinkedTxn.TxnDate))
                                    strFields = strFields & ",TxnDate"
                                    strValues = strValues & ",@TxnDate"
                                End If
                                ' RefNumber is optional here, as it is in the header insert.
                                If iLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", iLinkedTxn.RefNumber)
                                    strFields = strFields & ",RefNumber"
                                    strValues = strValues & ",@RefNumber"
                                End If
                                If iLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", iLinkedTxn.LinkType)
                                    strFields = strFields & ",LinkType"
                                    strValues = strValues & ",@LinkType"
                                End If
                                If iLinkedTxn.Amount <> "" Then
                                    ' Amount goes through Convert.ToDecimal with the current
                                    ' culture. Unreadable text throws and stops this estimate's
                                    ' remaining linked transactions.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iLinkedTxn.Amount))
                                    strFields = strFields & ",Amount"
                                    strValues = strValues & ",@Amount"
                                End If
                                ' The method does not derive PARENT_IDKEY from the estimate.
                                ' Whatever value the linked transaction object carries is stored
                                ' as given.
                                If iLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iLinkedTxn.PARENT_IDKEY)
                                    strFields = strFields & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out of the insert. Any other
                                ' value, including 0, is written. It is sent as its string form,
                                ' so the parameter travels as text, and Access converts it to the
                                ' column's type.
                                If iLinkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", iLinkedTxn.SeqNum.ToString)
                                    strFields = strFields & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If
                                ' A linked transaction with TxnID, TxnType and a SeqNum of 2
                                ' yields "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES
                                ' ( @TxnID,@TxnType,@SeqNum )" with three parameters in that
                                ' order.
                                strSQLUpdate = strSQLUpdate & strFields & " ) VALUES ( " & strValues & " )"
                                ' All linked transaction inserts share oConnAccess with the header
                                ' writes and the delete before them.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLUpdate
                            End With
                            ' Each linked transaction is its own statement and its own round trip
                            ' to the database. Nothing is batched.
                            commandAccess.ExecuteNonQuery()
                            ' The command is disposed before the next row replaces commandAccess.
                            commandAccess.Dispose()
                        Next iLinkedTxn
                        ' Raised with an empty name once every linked transaction of this estimate
                        ' has been inserted.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' strSQLUpdate is not reset when a child estimate starts. If the delete
                        ' throws, the logged SQL is the last statement built before it, which
                        ' belongs to another row or estimate.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & iEst.TxnID & ". " & strSQLUpdate & " " & ex.Message, gMyName, False)
                        ' NewError runs once for each estimate that fails in this pass. A single
                        ' estimate can therefore add up to four errors: one each for its header,
                        ' linked transactions, lines and groups.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next iEst

            ' The standalone line pass. Like the linked transaction pass, it touches only
            ' estimates whose list has entries, so an estimate with no lines keeps the
            ' estimatelineret rows already stored for its TxnID.
            For Each iEst In _estimateList
                ' Only estimates with standalone lines enter. An estimate that has only groups
                ' skips this pass, and no estimatelineret delete by TxnID runs for it here.
                If iEst.estimateLineRetList.Count > 0 Then
                    ' As in the linked transaction pass, there is one Try per estimate. A failing
                    ' line stops this estimate's later lines, and the pass moves on to the next
                    ' estimate.
                    Try
                        ' This is the same per-estimate cancel check as in the first pass. By the
                        ' time it is reached, every estimate's linked transactions have been
                        ' processed.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The estimatelineret rows for this TxnID are cleared before the
                        ' standalone lines are inserted. This pass runs before the group pass,
                        ' which writes more rows to the same table.
                        DeleteChildRecordFromDB("estimatelineret", iEst.TxnID)
                        ' Names the estimatelineret table for this estimate. The closing empty
                        ' ChildTableEvent follows only if every standalone line succeeds.
                        RaiseEvent ChildTableEvent("EstimateLineRet")
                        ' Raised once per estimate that has standalone lines.
                        RaiseEvent StatusEvent("Sending to database: EstimateLineRet")
                        ' Reset for each estimate, as in the first pass.
                        iC = 0
                        ' Walks only the standalone lines. Lines inside groups are written in the
                        ' group pass.
                        For Each iEstimateLineRet In iEst.estimateLineRetList
                            iC += 1
                            ' The second argument is the standalone line total built in the header
                            ' loop. Nested group lines are not part of it.
                            RaiseEvent ChildRecordEvent(iC, totalEstimateLineRetCount)
                            ' Emptied for each line, so its INSERT lists only its own columns.
                            strFields = ""
                            strValues = ""
                            'insert Code
                            strSQLUpdate = "INSERT INTO estimatelineret ( "
                            ' A new command for each line.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                ' Each line's parameters start at position 0.
                                .Parameters.Clear()
                                ' TxnLineID is the only line column appended without a comma, so
                                ' it has to stay the first block.
                                If iEstimateLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", iEstimateLineRet.TxnLineID)
                                    strFields = strFields & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If
                                ' ItemRef_ListID and ItemRef_FullName are tested separately, so
                                ' either can be written without the other.
                                If iEstimateLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", iEstimateLineRet.ItemRef_ListID)
                                    strFields = strFields & ",ItemRef_ListID"
                                    strValues = strValues & ",@ItemRef_ListID"
                                End If
                                If iEstimateLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", iEstimateLineRet.ItemRef_FullName)
                                    strFields = strFields & ",ItemRef_FullName"
                                    strValues = strValues & ",@ItemRef_FullName"
                                End If
                                If iEstimateLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", iEstimateLineRet.Desc)
                                    ' Desc is a reserved word in Access SQL (it is the descending
                                    ' sort keyword), so the column name is bracketed. The
                                    ' parameter is named @FooDesc instead of @Desc.
                                    strFields = strFields & ",[Desc]"
                                    strValues = strValues & ",@FooDesc"
                                End If
                                If iEstimateLineRet.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount, TaxAmount, MarkupRate
                                    ' and MarkupRatePercent are parsed with the current culture.
                                    ' One unreadable value throws and stops the rest of this
                                    ' estimate's lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(iEstimateLineRet.Quantity))
                                    strFields = strFields & ",Quantity"
                                    strValues = strValues & ",@Quantity"
                                End If
                                ' UnitOfMeasure is stored as text. It is not checked against
                                ' Quantity or the override unit set.
                                If iEstimateLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", iEstimateLineRet.UnitOfMeasure)
                                    strFields = strFields & ",UnitOfMeasure"
                                    strValues = strValues & ",@UnitOfMeasure"
                                End If
                                ' OverrideUOMSetRef_ListID and OverrideUOMSetRef_FullName are each
                                ' included only when they have text.
                                If iEstimateLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", iEstimateLineRet.OverrideUOMSetRef_ListID)
                                    strFields = strFields & ",OverrideUOMSetRef_ListID"
                                    strValues = strValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If iEstimateLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", iEstimateLineRet.OverrideUOMSetRef_FullName)
                                    strFields = strFields & ",OverrideUOMSetRef_FullName"
                                    strValues = strValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are separate columns. When both have text
                                ' both are written, and neither is derived from the other.
                                If iEstimateLineRet.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(iEstimateLineRet.Rate))
                                    strFields = strFields & ",Rate"
                                    strValues = strValues & ",@Rate"
                                End If
                                If iEstimateLineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(iEstimateLineRet.RatePercent))
                                    strFields = strFields & ",RatePercent"
                                    strValues = strValues & ",@RatePercent"
                                End If
                                ' The line's ClassRef is read from the line only. The header's
                                ' ClassRef is not copied down when the line's is empty.
                                If iEstimateLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", iEstimateLineRet.ClassRef_ListID)
                                    strFields = strFields & ",ClassRef_ListID"
                                    strValues = strValues & ",@ClassRef_ListID"
                                End If
                                If iEstimateLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", iEstimateLineRet.ClassRef_FullName)
                                    strFields = strFields & ",ClassRef_FullName"
                                    strValues = strValues & ",@ClassRef_FullName"
                                End If
                                ' Amount is parsed, never computed. The code does not multiply
                                ' Quantity by Rate, so a line with Quantity "2", Rate "5" and no
                                ' Amount stores no Amount.
                                If iEstimateLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iEstimateLineRet.Amount))
                                    strFields = strFields & ",Amount"
                                    strValues = strValues & ",@Amount"
                                End If
                                ' TaxAmount is parsed the same way and stored as given.
                                If iEstimateLineRet.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(iEstimateLineRet.TaxAmount))
                                    strFields = strFields & ",TaxAmount"
                                    strValues = strValues & ",@TaxAmount"
                                End If
                                ' InvSiteRef_ListID, InvSiteRef_FullName and the two InvSiteLocRef
                                ' columns below are four separate optional text columns.
                                If iEstimateLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", iEstimateLineRet.InvSiteRef_ListID)
                                    strFields = strFields & ",InvSiteRef_ListID"
                                    strValues = strValues & ",@InvSiteRef_ListID"
                                End If
                                If iEstimateLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", iEstimateLineRet.InvSiteRef_FullName)
                                    strFields = strFields & ",InvSiteRef_FullName"
                                    strValues = strValues & ",@InvSiteRef_FullName"
                                End If
                                If iEstimateLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", iEstimateLineRet.InvSiteLocRef_ListID)
                                    strFields = strFields & ",InvSiteLocRef_ListID"
                                    strValues = strValues & ",@InvSiteLocRef_ListID"
                                End If
                                If iEstimateLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", iEstimateLineRet.InvSiteLocRef_FullName)
                                    strFields = strFields & ",InvSiteLocRef_FullName"
                                    strValues = strValues & ",@InvSiteLocRef_FullName"
                                End If
                                ' The line's SalesTaxCodeRef pair is separate from the header's
                                ' CustSalesTaxCodeRef pair and is read only from the line.
                                If iEstimateLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", iEstimateLineRet.SalesTaxCodeRef_ListID)
                                    strFields = strFields & ",SalesTaxCodeRef_ListID"
                                    strValues = strValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If iEstimateLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", iEstimateLineRet.SalesTaxCodeRef_FullName)
                                    strFields = strFields & ",SalesTaxCodeRef_FullName"
                                    strValues = strValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' MarkupRate and MarkupRatePercent are both decimals. "12.5" is
                                ' stored as 12.5, while "12.5%" throws and stops this estimate's
                                ' remaining lines.
                                If iEstimateLineRet.MarkupRate <> "" Then
                                    .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(iEstimateLineRet.MarkupRate))
                                    strFields = strFields & ",MarkupRate"
                                    strValues = strValues & ",@MarkupRate"
                                End If
                                If iEstimateLineRet.MarkupRatePercent <> "" Then
                                    .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(iEstimateLineRet.MarkupRatePercent))
                                    strFields = strFields & ",MarkupRatePercent"
                                    strValues = strValues & ",@MarkupRatePercent"
                                End If
                                ' Other1 and Other2 are written only when non-empty, unlike the
                                ' custom fields below, which are always listed.
                                If iEstimateLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", iEstimateLineRet.Other1)
                                    strFields = strFields & ",Other1"
                                    strValues = strValues & ",@Other1"
                                End If
                                If iEstimateLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", iEstimateLineRet.Other2)
                                    strFields = strFields & ",Other2"
                                    strValues = strValues & ",@Other2"
                                End If
                                ' From here on the fifteen custom fields are always listed, with
                                ' DBNull for an empty value. A line's INSERT therefore always has
                                ' at least fifteen columns.
                                If iEstimateLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", iEstimateLineRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Appended outside the If, so each custom field takes one slot in
                                ' both lists whatever its value.
                                strFields = strFields & ",CustomField1"
                                strValues = strValues & ",@CustomField1"
                                If iEstimateLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", iEstimateLineRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField2"
                                strValues = strValues & ",@CustomField2"
                                If iEstimateLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", iEstimateLineRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField3"
                                strValues = strValues & ",@CustomField3"
                                If iEstimateLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", iEstimateLineRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField4"
                                strValues = strValues & ",@CustomField4"
                                If iEstimateLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", iEstimateLineRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField5"
                                strValues = strValues & ",@CustomField5"
                                If iEstimateLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", iEstimateLineRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField6"
                                strValues = strValues & ",@CustomField6"
                                If iEstimateLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", iEstimateLineRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField7"
                                strValues = strValues & ",@CustomField7"
                                If iEstimateLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", iEstimateLineRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField8"
                                strValues = strValues & ",@CustomField8"
                                If iEstimateLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", iEstimateLineRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField9"
                                strValues = strValues & ",@CustomField9"
                                If iEstimateLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", iEstimateLineRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField10"
                                strValues = strValues & ",@CustomField10"
                                If iEstimateLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", iEstimateLineRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField11"
                                strValues = strValues & ",@CustomField11"
                                If iEstimateLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", iEstimateLineRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField12"
                                strValues = strValues & ",@CustomField12"
                                If iEstimateLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", iEstimateLineRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField13"
                                strValues = strValues & ",@CustomField13"
                                If iEstimateLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", iEstimateLineRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField14"
                                strValues = strValues & ",@CustomField14"
                                If iEstimateLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", iEstimateLineRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField15"
                                strValues = strValues & ",@CustomField15"

                                ' PARENT_IDKEY, GroupPARENT_IDKEY and SeqNum come after the
                                ' fifteen custom fields in both the column list and the parameter
                                ' collection. Reordering one without the other breaks the
                                ' positional binding.
                                If iEstimateLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iEstimateLineRet.PARENT_IDKEY)
                                    strFields = strFields & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written as the line carries it and left out
                                ' when empty. This pass does not fill it in from any group.
                                If iEstimateLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", iEstimateLineRet.GroupPARENT_IDKEY)
                                    strFields = strFields & ",GroupPARENT_IDKEY"
                                    strValues = strValues & ",@GroupPARENT_IDKEY"
                                End If
                                If iEstimateLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", iEstimateLineRet.SeqNum.ToString)
                                    strFields = strFields & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If
                                ' A line with only TxnLineID and a SeqNum of 0 still produces 17
                                ' columns: TxnLineID, the fifteen custom fields and SeqNum.
                                strSQLUpdate = strSQLUpdate & strFields & " ) VALUES ( " & strValues & " )"
                                ' Runs on the same oConnAccess as every other statement here.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLUpdate
                            End With
                            ' One statement per line. A failing line stops only this estimate's
                            ' remaining standalone lines, and the other estimates' lines are
                            ' unaffected.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next iEstimateLineRet
                        ' Closes the table event for this estimate only after all of its
                        ' standalone lines are written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' As in the first pass, the logged SQL is the line being built when the
                        ' failure happened, or the last earlier statement if the delete threw.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & iEst.TxnID & ". " & strSQLUpdate & " " & ex.Message, gMyName, False)
                        ' Adds one error for this estimate's line pass.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next iEst

            ' The group pass runs last, after the standalone lines of every estimate are in place.
            ' An estimate with no groups is skipped, and its stored group rows stay.
            For Each iEst In _estimateList
                ' Only estimates with groups enter. An estimate with groups but no standalone
                ' lines had no estimatelineret delete by TxnID in the line pass.
                If iEst.estimateLineGroupRetList.Count > 0 Then
                    ' A single Try covers the group delete, every group insert and every nested
                    ' line insert of this estimate.
                    Try
                        ' Reached only after both earlier passes have finished for every estimate.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Only estimatelinegroupret is cleared here by TxnID. The nested lines of
                        ' each group are handled per group further down.
                        DeleteChildRecordFromDB("estimatelinegroupret", iEst.TxnID)
                        ' The event names only the group table, although nested lines go into
                        ' estimatelineret within this same pass.
                        RaiseEvent ChildTableEvent("EstimateLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: EstimateLineGroupRet")
                        ' iC counts groups only. Nested lines do not advance it.
                        iC = 0
                        ' Groups are written in list order, and each group's nested lines are
                        ' written right after it.
                        For Each iEstimateLineGroupRet In iEst.estimateLineGroupRetList
                            iC += 1
                            ' The second argument is the group total built in the header loop.
                            RaiseEvent ChildRecordEvent(iC, totalEstimateLineGroupRetCount)
                            strFields = ""
                            strValues = ""
                            'insert Code
                            strSQLUpdate = "INSERT INTO estimatelinegroupret ( "
                            ' A new command for each group row.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first group column and the only one appended
                                ' without a comma.
                                If iEstimateLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", iEstimateLineGroupRet.TxnLineID)
                                    strFields = strFields & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If
                                ' ItemGroupRef_ListID and ItemGroupRef_FullName are optional and
                                ' tested separately.
                                If iEstimateLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", iEstimateLineGroupRet.ItemGroupRef_ListID)
                                    strFields = strFields & ",ItemGroupRef_ListID"
                                    strValues = strValues & ",@ItemGroupRef_ListID"
                                End If
                                If iEstimateLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", iEstimateLineGroupRet.ItemGroupRef_FullName)
                                    strFields = strFields & ",ItemGroupRef_FullName"
                                    strValues = strValues & ",@ItemGroupRef_FullName"
                                End If
                                If iEstimateLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", iEstimateLineGroupRet.Desc)
                                    ' Desc is bracketed here for the same reason as in the line
                                    ' table. The group row uses the same parameter name, @FooDesc.
                                    strFields = strFields & ",[Desc]"
                                    strValues = strValues & ",@FooDesc"
                                End If
                                ' The group row's Quantity is parsed from the group itself and is
                                ' not derived from its nested lines.
                                If iEstimateLineGroupRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(iEstimateLineGroupRet.Quantity))
                                    strFields = strFields & ",Quantity"
                                    strValues = strValues & ",@Quantity"
                                End If
                                ' UnitOfMeasure and the two override reference columns follow the
                                ' same optional text rule as on lines.
                                If iEstimateLineGroupRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", iEstimateLineGroupRet.UnitOfMeasure)
                                    strFields = strFields & ",UnitOfMeasure"
                                    strValues = strValues & ",@UnitOfMeasure"
                                End If
                                If iEstimateLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", iEstimateLineGroupRet.OverrideUOMSetRef_ListID)
                                    strFields = strFields & ",OverrideUOMSetRef_ListID"
                                    strValues = strValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If iEstimateLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", iEstimateLineGroupRet.OverrideUOMSetRef_FullName)
                                    strFields = strFields & ",OverrideUOMSetRef_FullName"
                                    strValues = strValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                If iEstimateLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup accepts only "True" or "False" text. Any
                                    ' other non-empty value throws and stops this estimate's
                                    ' remaining groups.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(iEstimateLineGroupRet.IsPrintItemsInGroup))
                                    ' Bound as a Boolean, which AddWithValue maps to the OleDb
                                    ' Boolean type.
                                    strFields = strFields & ",IsPrintItemsInGroup"
                                    strValues = strValues & ",@IsPrintItemsInGroup"
                                End If
                                ' TotalAmount is taken from the group as given. The nested lines'
                                ' amounts are not summed into it.
                                If iEstimateLineGroupRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(iEstimateLineGroupRet.TotalAmount))
                                    strFields = strFields & ",TotalAmount"
                                    strValues = strValues & ",@TotalAmount"
                                End If
                                ' Group custom fields follow the line rule: always listed, with
                                ' DBNull when empty.
                                If iEstimateLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", iEstimateLineGroupRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField1"
                                strValues = strValues & ",@CustomField1"
                                If iEstimateLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", iEstimateLineGroupRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField2"
                                strValues = strValues & ",@CustomField2"
                                If iEstimateLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", iEstimateLineGroupRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField3"
                                strValues = strValues & ",@CustomField3"
                                If iEstimateLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", iEstimateLineGroupRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField4"
                                strValues = strValues & ",@CustomField4"
                                If iEstimateLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", iEstimateLineGroupRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField5"
                                strValues = strValues & ",@CustomField5"
                                If iEstimateLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", iEstimateLineGroupRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField6"
                                strValues = strValues & ",@CustomField6"
                                If iEstimateLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", iEstimateLineGroupRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField7"
                                strValues = strValues & ",@CustomField7"
                                If iEstimateLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", iEstimateLineGroupRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField8"
                                strValues = strValues & ",@CustomField8"
                                If iEstimateLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", iEstimateLineGroupRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField9"
                                strValues = strValues & ",@CustomField9"
                                If iEstimateLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", iEstimateLineGroupRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField10"
                                strValues = strValues & ",@CustomField10"
                                If iEstimateLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", iEstimateLineGroupRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField11"
                                strValues = strValues & ",@CustomField11"
                                If iEstimateLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", iEstimateLineGroupRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField12"
                                strValues = strValues & ",@CustomField12"
                                If iEstimateLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", iEstimateLineGroupRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField13"
                                strValues = strValues & ",@CustomField13"
                                If iEstimateLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", iEstimateLineGroupRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField14"
                                strValues = strValues & ",@CustomField14"
                                If iEstimateLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", iEstimateLineGroupRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strFields = strFields & ",CustomField15"
                                strValues = strValues & ",@CustomField15"

                                ' PARENT_IDKEY, GroupPARENT_IDKEY and SeqNum come after the custom
                                ' fields here too, in the same order as on lines.
                                If iEstimateLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iEstimateLineGroupRet.PARENT_IDKEY)
                                    strFields = strFields & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If
                                If iEstimateLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", iEstimateLineGroupRet.GroupPARENT_IDKEY)
                                    strFields = strFields & ",GroupPARENT_IDKEY"
                                    strValues = strValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Any other value is sent as
                                ' its text form.
                                If iEstimateLineGroupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", iEstimateLineGroupRet.SeqNum.ToString)
                                    strFields = strFields & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If
                                ' Groups use the same always-listed custom fields as lines. A
                                ' group with only TxnLineID and SeqNum therefore still inserts 17
                                ' columns.
                                strSQLUpdate = strSQLUpdate & strFields & " ) VALUES ( " & strValues & " )"
                                ' The same oConnAccess as every other statement.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = strSQLUpdate
                            End With
                            ' A failure in the group insert or any nested line insert leaves the
                            ' Try for the whole estimate. Any remaining groups of this estimate,
                            ' and their lines, are not written.
                            commandAccess.ExecuteNonQuery()
                            ' The command is disposed before commandAccess is reused for the
                            ' group's nested lines.
                            commandAccess.Dispose()
                            ' This runs once per group, only after the group row itself has been
                            ' inserted, and before any of the group's nested lines are written. It
                            ' is called with the estimatelineret table and the group's TxnLineID.
                            ' The whole group pass runs after the standalone line pass, so this
                            ' call comes after those line inserts.
                            Module_SDKCore.DeleteChildGroupRecordFromDB("estimatelineret", iEstimateLineGroupRet.TxnLineID)
                            ' Nested lines go into the same estimatelineret table as the
                            ' standalone lines. Each is built with the same column list and
                            ' positional order as the standalone line insert.
                            For Each iEstimateLineRet In iEstimateLineGroupRet.estimateLineRetList
                                ' Emptied for each nested line. Until this point the strings still
                                ' hold the group row's lists.
                                strFields = ""
                                strValues = ""
                                ' Reuses strSQLUpdate for the nested line, so the log shows the
                                ' nested statement if a nested line fails.
                                strSQLUpdate = "INSERT INTO estimatelineret ( "
                                ' A new command for each nested line.
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    ' Each nested line's parameters start at position 0.
                                    .Parameters.Clear()
                                    ' The nested line builder matches the standalone one block for
                                    ' block, with TxnLineID first and no comma. Both write to
                                    ' estimatelineret, so a column added to one builder and not
                                    ' the other makes the two kinds of line differ.
                                    If iEstimateLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", iEstimateLineRet.TxnLineID)
                                        strFields = strFields & "TxnLineID"
                                        strValues = strValues & "@TxnLineID"
                                    End If
                                    If iEstimateLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", iEstimateLineRet.ItemRef_ListID)
                                        strFields = strFields & ",ItemRef_ListID"
                                        strValues = strValues & ",@ItemRef_ListID"
                                    End If
                                    If iEstimateLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", iEstimateLineRet.ItemRef_FullName)
                                        strFields = strFields & ",ItemRef_FullName"
                                        strValues = strValues & ",@ItemRef_FullName"
                                    End If
                                    ' Desc is bracketed and bound as @FooDesc here, as in the
                                    ' standalone builder.
                                    If iEstimateLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", iEstimateLineRet.Desc)
                                        strFields = strFields & ",[Desc]"
                                        strValues = strValues & ",@FooDesc"
                                    End If
                                    ' Numeric columns of a nested line are parsed with the current
                                    ' culture. One bad value stops this group's remaining lines
                                    ' and every later group of the estimate.
                                    If iEstimateLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(iEstimateLineRet.Quantity))
                                        strFields = strFields & ",Quantity"
                                        strValues = strValues & ",@Quantity"
                                    End If
                                    If iEstimateLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", iEstimateLineRet.UnitOfMeasure)
                                        strFields = strFields & ",UnitOfMeasure"
                                        strValues = strValues & ",@UnitOfMeasure"
                                    End If
                                    If iEstimateLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", iEstimateLineRet.OverrideUOMSetRef_ListID)
                                        strFields = strFields & ",OverrideUOMSetRef_ListID"
                                        strValues = strValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If iEstimateLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", iEstimateLineRet.OverrideUOMSetRef_FullName)
                                        strFields = strFields & ",OverrideUOMSetRef_FullName"
                                        strValues = strValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If iEstimateLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(iEstimateLineRet.Rate))
                                        strFields = strFields & ",Rate"
                                        strValues = strValues & ",@Rate"
                                    End If
                                    If iEstimateLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(iEstimateLineRet.RatePercent))
                                        strFields = strFields & ",RatePercent"
                                        strValues = strValues & ",@RatePercent"
                                    End If
                                    If iEstimateLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", iEstimateLineRet.ClassRef_ListID)
                                        strFields = strFields & ",ClassRef_ListID"
                                        strValues = strValues & ",@ClassRef_ListID"
                                    End If
                                    If iEstimateLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", iEstimateLineRet.ClassRef_FullName)
                                        strFields = strFields & ",ClassRef_FullName"
                                        strValues = strValues & ",@ClassRef_FullName"
                                    End If
                                    ' As in standalone lines, Amount is stored only as given and
                                    ' is never computed.
                                    If iEstimateLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iEstimateLineRet.Amount))
                                        strFields = strFields & ",Amount"
                                        strValues = strValues & ",@Amount"
                                    End If
                                    If iEstimateLineRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(iEstimateLineRet.TaxAmount))
                                        strFields = strFields & ",TaxAmount"
                                        strValues = strValues & ",@TaxAmount"
                                    End If
                                    If iEstimateLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", iEstimateLineRet.InvSiteRef_ListID)
                                        strFields = strFields & ",InvSiteRef_ListID"
                                        strValues = strValues & ",@InvSiteRef_ListID"
                                    End If
                                    If iEstimateLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", iEstimateLineRet.InvSiteRef_FullName)
                                        strFields = strFields & ",InvSiteRef_FullName"
                                        strValues = strValues & ",@InvSiteRef_FullName"
                                    End If
                                    If iEstimateLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", iEstimateLineRet.InvSiteLocRef_ListID)
                                        strFields = strFields & ",InvSiteLocRef_ListID"
                                        strValues = strValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If iEstimateLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", iEstimateLineRet.InvSiteLocRef_FullName)
                                        strFields = strFields & ",InvSiteLocRef_FullName"
                                        strValues = strValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    If iEstimateLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", iEstimateLineRet.SalesTaxCodeRef_ListID)
                                        strFields = strFields & ",SalesTaxCodeRef_ListID"
                                        strValues = strValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If iEstimateLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", iEstimateLineRet.SalesTaxCodeRef_FullName)
                                        strFields = strFields & ",SalesTaxCodeRef_FullName"
                                        strValues = strValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If iEstimateLineRet.MarkupRate <> "" Then
                                        .Parameters.AddWithValue("@MarkupRate", Convert.ToDecimal(iEstimateLineRet.MarkupRate))
                                        strFields = strFields & ",MarkupRate"
                                        strValues = strValues & ",@MarkupRate"
                                    End If
                                    If iEstimateLineRet.MarkupRatePercent <> "" Then
                                        .Parameters.AddWithValue("@MarkupRatePercent", Convert.ToDecimal(iEstimateLineRet.MarkupRatePercent))
                                        strFields = strFields & ",MarkupRatePercent"
                                        strValues = strValues & ",@MarkupRatePercent"
                                    End If
                                    If iEstimateLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", iEstimateLineRet.Other1)
                                        strFields = strFields & ",Other1"
                                        strValues = strValues & ",@Other1"
                                    End If
                                    If iEstimateLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", iEstimateLineRet.Other2)
                                        strFields = strFields & ",Other2"
                                        strValues = strValues & ",@Other2"
                                    End If
                                    ' The custom fields are always listed, so a nested line also
                                    ' has at least fifteen columns.
                                    If iEstimateLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", iEstimateLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField1"
                                    strValues = strValues & ",@CustomField1"
                                    If iEstimateLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", iEstimateLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField2"
                                    strValues = strValues & ",@CustomField2"
                                    If iEstimateLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", iEstimateLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField3"
                                    strValues = strValues & ",@CustomField3"
                                    If iEstimateLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", iEstimateLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField4"
                                    strValues = strValues & ",@CustomField4"
                                    If iEstimateLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", iEstimateLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField5"
                                    strValues = strValues & ",@CustomField5"
                                    If iEstimateLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", iEstimateLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField6"
                                    strValues = strValues & ",@CustomField6"
                                    If iEstimateLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", iEstimateLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField7"
                                    strValues = strValues & ",@CustomField7"
                                    If iEstimateLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", iEstimateLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField8"
                                    strValues = strValues & ",@CustomField8"
                                    If iEstimateLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", iEstimateLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField9"
                                    strValues = strValues & ",@CustomField9"
                                    If iEstimateLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", iEstimateLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField10"
                                    strValues = strValues & ",@CustomField10"
                                    If iEstimateLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", iEstimateLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField11"
                                    strValues = strValues & ",@CustomField11"
                                    If iEstimateLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", iEstimateLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField12"
                                    strValues = strValues & ",@CustomField12"
                                    If iEstimateLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", iEstimateLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField13"
                                    strValues = strValues & ",@CustomField13"
                                    If iEstimateLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", iEstimateLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField14"
                                    strValues = strValues & ",@CustomField14"
                                    If iEstimateLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", iEstimateLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    strFields = strFields & ",CustomField15"
                                    strValues = strValues & ",@CustomField15"

                                    ' Both keys are written as the nested line carries them. The
                                    ' loop does not set GroupPARENT_IDKEY from the enclosing
                                    ' group.
                                    If iEstimateLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", iEstimateLineRet.PARENT_IDKEY)
                                        strFields = strFields & ",PARENT_IDKEY"
                                        strValues = strValues & ",@PARENT_IDKEY"
                                    End If
                                    If iEstimateLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", iEstimateLineRet.GroupPARENT_IDKEY)
                                        strFields = strFields & ",GroupPARENT_IDKEY"
                                        strValues = strValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' The same SeqNum rule applies here: -1 is left out and every
                                    ' other value is sent as text.
                                    If iEstimateLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", iEstimateLineRet.SeqNum.ToString)
                                        strFields = strFields & ",SeqNum"
                                        strValues = strValues & ",@SeqNum"
                                    End If
                                    ' Gives the same statement shape as the standalone line
                                    ' insert, into the same estimatelineret table.
                                    strSQLUpdate = strSQLUpdate & strFields & " ) VALUES ( " & strValues & " )"
                                    ' The same oConnAccess again.
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = strSQLUpdate
                                End With
                                ' No ChildRecordEvent is raised for nested lines, so during this
                                ' pass progress listeners see only the group count.
                                commandAccess.ExecuteNonQuery()
                                ' Disposed before the next nested line or group replaces
                                ' commandAccess.
                                commandAccess.Dispose()

                            Next iEstimateLineRet
                        Next iEstimateLineGroupRet
                        ' Raised after every group and nested line of this estimate has been
                        ' written, mirroring the end of the other two passes.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The logged SQL is the group or nested line statement in progress. The
                        ' message names the estimate's TxnID, not the group's TxnLineID.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & iEst.TxnID & ". " & strSQLUpdate & " " & ex.Message, gMyName, False)
                        ' Adds one error for this estimate's group pass, whichever group or nested
                        ' line failed.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")

                    End Try
                End If
            Next iEst
        End If

    End Sub

#End Region

End Class
