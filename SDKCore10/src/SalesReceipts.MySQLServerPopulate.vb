#Region "Imports"
Imports MySql.Data.MySqlClient

#End Region
Partial Public Class SalesReceipts
#Region "Public Access"

#Region "Populate Functions"

#Region "MySQL Server"
    ''' <summary>
    ''' Writes the receipt list to MySQL in three passes: header rows first, then line rows, then
    ''' line-group rows with their nested lines. The header pass must come first because it also
    ''' gathers the line and group totals used for progress in the later passes.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' SQLString is used only for the per-receipt existence check. Every write statement is
        ' built in MySQLString instead, so the lookup text never mixes into an update or insert.
        Dim SQLString As String = ""
        ' MySQLString is declared once for the whole method and reused by all three passes. Each
        ' Catch logs its current text, so the logged statement is whichever one was last assigned.
        ' In the group pass that can be a nested line insert rather than the group insert.
        Dim MySQLString As String = ""
        ' tempSQLFieldStr gathers the column names of one INSERT. It is reset to empty before
        ' every insert in every pass; without that reset, the previous row's columns would lead
        ' the next statement.
        Dim tempSQLFieldStr As String = ""
        ' tempSQLValueStr gathers the @placeholders that match tempSQLFieldStr item for item. It
        ' is reset at the same points, so the two lists always describe the same row.
        Dim tempSQLValueStr As String = ""
        ' counter is an Object because it holds the boxed result of ExecuteScalar. The comparison
        ' with 0 below is therefore late-bound.
        Dim counter As Object = 0
        ' These totals are the denominators for per-line progress in the child passes. They sum
        ' the line and group counts of the receipts handled in the header pass.
        Dim LineTotal As Long = 0
        ' LineGroupTotal counts group rows only. Lines nested inside groups are added to neither
        ' total, so the group pass reports progress against the number of groups alone.
        Dim LineGroupTotal As Long = 0
        ' Header pass. Each receipt has its own Try, so a failing receipt is logged and the loop
        ' moves on. The header rows of later receipts are still written.
        For Each dataRecord As SalesReceipt In _salesReceiptList
            ' An exception from parsing, the lookup or the write lands in the Catch below. That
            ' skips the RecordEvent and the total updates for this receipt.
            Try
                ' Cancellation returns at once. Receipts already handled stay written, and the
                ' child-table passes below are skipped.
                If (gCancel) Then
                    ' The event is raised before leaving so listeners learn of the stop. No
                    ' RecordEvent follows for this receipt.
                    RaiseEvent CancelEvent()
                    ' Return exits from inside the Try, so the Catch is not entered and the cancel
                    ' is not logged as an error.
                    Return
                End If
                ' Cleared per receipt, so a failure before any SQL is built logs an empty
                ' statement, not the previous receipt's text.
                MySQLString = ""
                ' Raised for each receipt before the lookup, so the status appears even for a
                ' receipt that then fails.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")
                ' The existence lookup runs only under these flags. When it is skipped, counter is
                ' not refreshed for this record and keeps its earlier value. It starts at 0, which
                ' sends the record to INSERT.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords Then
                    ' COUNT(*) with no GROUP BY always returns one row, so ExecuteScalar yields 0
                    ' for an unknown TxnID rather than Nothing. A TxnID stored once gives 1 and
                    ' sends the receipt to the UPDATE branch. A TxnID stored twice gives 2 and
                    ' takes the same branch, and the WHERE then matches both rows.
                    SQLString = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = @TxnID"
                    ' commandMySQL and oConnMySQL are shared by the class. Each statement here
                    ' replaces the command held in commandMySQL.
                    commandMySQL = New MySqlCommand(SQLString, oConnMySQL)
                    ' TxnID is matched through a parameter, so its text is never spliced into the
                    ' SQL string.
                    commandMySQL.Parameters.AddWithValue("@TxnID", dataRecord.TxnID)
                    ' MySQL returns COUNT(*) as a 64-bit integer, boxed into counter.
                    counter = commandMySQL.ExecuteScalar
                End If
                ' A count above zero means a row with this TxnID exists, so its columns are
                ' overwritten. Otherwise a new row is inserted.
                If counter > 0 Then 'UPDATE QB record
                    ' The SET items are appended to this prefix one field at a time. The space
                    ' after Set lets the first item follow it directly once the leading comma is
                    ' removed further down.
                    MySQLString = "UPDATE salesreceipt Set "
                    ' Parameters are bound to this new command in the same order the SET items are
                    ' appended, so each @name in the text has its value added beside it.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        ' Starts the update with no bound parameters, so each @name added below
                        ' belongs only to the current receipt.
                        .Parameters.Clear()
                        ' Dates, numbers and flags are added to SET only when non-empty. An empty
                        ' value leaves the stored column unchanged instead of nulling it.
                        ' TimeCreated carries no leading comma, and every later item brings its
                        ' own; when TimeCreated is empty, the leading comma after "Set" is
                        ' removed before the WHERE is appended.
                        If dataRecord.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the text must
                            ' match its date order. If the text carries a UTC offset,
                            ' DateTime.Parse shifts it to local time. Unparseable text throws, and
                            ' the whole receipt is skipped by the Catch below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dataRecord.TimeCreated))
                            ' TimeCreated is the only SET item written without a leading comma.
                            ' Every later item begins with a comma, and the Replace before the
                            ' WHERE relies on that shape.
                            MySQLString &= "TimeCreated=@TimeCreated"
                        End If
                        If dataRecord.TimeModified <> "" Then
                            ' TimeModified is parsed the same way as TimeCreated. Text that cannot
                            ' be parsed throws here, before any SQL runs, so nothing of this
                            ' receipt is written.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dataRecord.TimeModified))
                            ' Skip-if-empty: a blank TimeModified leaves the stored value as it
                            ' was.
                            MySQLString &= ",TimeModified=@TimeModified"
                        End If
                        If dataRecord.EditSequence <> "" Then
                            ' EditSequence is bound as the source string with no parsing, so any
                            ' text is accepted and stored as given.
                            .Parameters.AddWithValue("@EditSequence", dataRecord.EditSequence)
                            ' Only a present EditSequence is written; an empty one keeps the
                            ' stored value.
                            MySQLString &= ",EditSequence=@EditSequence"
                        End If
                        If dataRecord.TxnNumber <> "" Then
                            ' Integer.Parse throws a FormatException on non-digit text and an
                            ' OverflowException beyond the Int32 range. Either one skips the whole
                            ' receipt.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dataRecord.TxnNumber))
                            ' Example: TxnNumber "1024" is bound as the Int32 1024. " 1024 " also
                            ' parses, because Integer.Parse allows surrounding whitespace.
                            ' "1024.0" throws and skips the receipt.
                            MySQLString &= ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference and text columns are always in the SET list. An empty source
                        ' value writes NULL, so a field cleared at the source is cleared here too.
                        If dataRecord.CustomerRef_ListID <> "" Then
                            ' The ListID text goes in as a parameter value, so any characters it
                            ' holds are sent as data and never become part of the SQL text.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dataRecord.CustomerRef_ListID)
                        Else
                            ' System.Convert.DBNull is DBNull.Value. Binding it makes the
                            ' parameter SQL NULL, so this assignment clears the column.
                            .Parameters.AddWithValue("@CustomerRef_ListID", System.Convert.DBNull)
                        End If
                        ' The assignment text is appended whether a value or NULL was bound, so
                        ' CustomerRef_ListID is always in the SET list.
                        MySQLString &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If dataRecord.CustomerRef_FullName <> "" Then
                            ' The full name is bound independently of the ListID, so one can hold
                            ' text while the other is NULL.
                            .Parameters.AddWithValue("@CustomerRef_FullName", dataRecord.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", System.Convert.DBNull)
                        End If
                        ' Example: a receipt whose customer reference is empty at the source sets
                        ' both CustomerRef columns to NULL, replacing any customer stored by an
                        ' earlier run.
                        MySQLString &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        If dataRecord.ClassRef_ListID <> "" Then
                            ' ClassRef follows the NULL rule, so a receipt with no class clears a
                            ' class stored earlier.
                            .Parameters.AddWithValue("@ClassRef_ListID", dataRecord.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", System.Convert.DBNull)
                        End If
                        ' ClassRef_ListID is always assigned in the update, with either the source
                        ' text or NULL.
                        MySQLString &= ",ClassRef_ListID=@ClassRef_ListID"
                        If dataRecord.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dataRecord.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", System.Convert.DBNull)
                        End If
                        ' ClassRef_FullName is always in the SET list as well. The ListID and the
                        ' name of each reference are nulled separately, each from its own source
                        ' field.
                        MySQLString &= ",ClassRef_FullName=@ClassRef_FullName"
                        If dataRecord.TemplateRef_ListID <> "" Then
                            ' TemplateRef_ListID is bound as text, or as NULL when empty.
                            .Parameters.AddWithValue("@TemplateRef_ListID", dataRecord.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", System.Convert.DBNull)
                        End If
                        ' TemplateRef_ListID joins the SET list in both cases, like the other
                        ' reference columns above.
                        MySQLString &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        If dataRecord.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", dataRecord.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", System.Convert.DBNull)
                        End If
                        ' TemplateRef_FullName closes the template pair; both template columns are
                        ' assigned on every update.
                        MySQLString &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        If dataRecord.TxnDate <> "" Then
                            ' TxnDate is parsed into a DateTime. A date-only text gives midnight
                            ' of that day.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dataRecord.TxnDate))
                            ' Unlike the reference columns, TxnDate is skip-if-empty, so a missing
                            ' date never clears the stored one.
                            MySQLString &= ",TxnDate=@TxnDate"
                        End If
                        If dataRecord.RefNumber <> "" Then
                            ' RefNumber is bound as text, not parsed, so leading zeros and letters
                            ' in the number are kept.
                            .Parameters.AddWithValue("@RefNumber", dataRecord.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", System.Convert.DBNull)
                        End If
                        ' RefNumber is always assigned: the source text, or NULL when the source
                        ' has none.
                        MySQLString &= ",RefNumber=@RefNumber"
                        If dataRecord.BillAddress_Addr1 <> "" Then
                            ' Each bill-address line is bound as text, or as NULL when empty, with
                            ' one column per source field.
                            .Parameters.AddWithValue("@BillAddress_Addr1", dataRecord.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", System.Convert.DBNull)
                        End If
                        ' Example: the stored row holds Addr1 to Addr3 and the new receipt has
                        ' only Addr1. The update writes NULL into Addr2 and Addr3, so no stale
                        ' lines remain from the older address.
                        MySQLString &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        If dataRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", dataRecord.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", System.Convert.DBNull)
                        End If
                        ' Addr2 is always assigned, like every bill-address column.
                        MySQLString &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        If dataRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", dataRecord.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", System.Convert.DBNull)
                        End If
                        ' Addr3 follows the same always-assigned rule.
                        MySQLString &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        If dataRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", dataRecord.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", System.Convert.DBNull)
                        End If
                        ' Addr4 follows the same always-assigned rule.
                        MySQLString &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        If dataRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", dataRecord.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", System.Convert.DBNull)
                        End If
                        ' Addr5 is the last street line. All five street lines are written on
                        ' every update.
                        MySQLString &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        If dataRecord.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", dataRecord.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", System.Convert.DBNull)
                        End If
                        ' City is always assigned, as text or NULL.
                        MySQLString &= ",BillAddress_City=@BillAddress_City"
                        If dataRecord.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", dataRecord.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", System.Convert.DBNull)
                        End If
                        ' State is always assigned, as text or NULL.
                        MySQLString &= ",BillAddress_State=@BillAddress_State"
                        If dataRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", dataRecord.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", System.Convert.DBNull)
                        End If
                        ' PostalCode is bound as text, so codes with leading zeros or letters keep
                        ' their exact form.
                        MySQLString &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If dataRecord.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", dataRecord.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", System.Convert.DBNull)
                        End If
                        ' Country is always assigned, as text or NULL.
                        MySQLString &= ",BillAddress_Country=@BillAddress_Country"
                        If dataRecord.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", dataRecord.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", System.Convert.DBNull)
                        End If
                        ' The note closes the bill block; all ten bill-address columns are
                        ' assigned on every update.
                        MySQLString &= ",BillAddress_Note=@BillAddress_Note"
                        If dataRecord.ShipAddress_Addr1 <> "" Then
                            ' The ship-address block mirrors the bill-address block column for
                            ' column, with the same NULL-on-empty rule. The two addresses are
                            ' cleared independently of each other.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", dataRecord.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", System.Convert.DBNull)
                        End If
                        ' ShipAddress_Addr1 is always assigned.
                        MySQLString &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If dataRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", dataRecord.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", System.Convert.DBNull)
                        End If
                        MySQLString &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If dataRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", dataRecord.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", System.Convert.DBNull)
                        End If
                        MySQLString &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If dataRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", dataRecord.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", System.Convert.DBNull)
                        End If
                        MySQLString &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If dataRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", dataRecord.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", System.Convert.DBNull)
                        End If
                        ' The five ship street lines are all written on every update, so a shorter
                        ' new ship address clears the extra lines.
                        MySQLString &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If dataRecord.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", dataRecord.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", System.Convert.DBNull)
                        End If
                        ' ShipAddress_City is always assigned, as text or NULL.
                        MySQLString &= ",ShipAddress_City=@ShipAddress_City"
                        If dataRecord.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", dataRecord.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", System.Convert.DBNull)
                        End If
                        MySQLString &= ",ShipAddress_State=@ShipAddress_State"
                        If dataRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", dataRecord.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", System.Convert.DBNull)
                        End If
                        ' The ship postal code is bound as text, like the bill postal code.
                        MySQLString &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If dataRecord.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", dataRecord.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", System.Convert.DBNull)
                        End If
                        MySQLString &= ",ShipAddress_Country=@ShipAddress_Country"
                        If dataRecord.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", dataRecord.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", System.Convert.DBNull)
                        End If
                        ' With the note, all ten ship-address columns are assigned on every
                        ' update.
                        MySQLString &= ",ShipAddress_Note=@ShipAddress_Note"
                        If dataRecord.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any case and
                            ' with surrounding whitespace. Text such as "1" or "0" throws a
                            ' FormatException and skips the receipt.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dataRecord.IsPending))
                            ' Skip-if-empty: a blank IsPending leaves the stored flag unchanged.
                            ' It is never turned into False.
                            MySQLString &= ",IsPending=@IsPending"
                        End If
                        If dataRecord.CheckNumber <> "" Then
                            ' CheckNumber is bound as text, not parsed, so any format is accepted.
                            .Parameters.AddWithValue("@CheckNumber", dataRecord.CheckNumber)
                        Else
                            .Parameters.AddWithValue("@CheckNumber", System.Convert.DBNull)
                        End If
                        ' CheckNumber is always assigned, so a receipt with no check number clears
                        ' a stored one.
                        MySQLString &= ",CheckNumber=@CheckNumber"
                        If dataRecord.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dataRecord.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", System.Convert.DBNull)
                        End If
                        ' PaymentMethodRef_ListID is always assigned, as text or NULL.
                        MySQLString &= ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        If dataRecord.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dataRecord.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", System.Convert.DBNull)
                        End If
                        ' PaymentMethodRef_FullName is always assigned alongside the ListID above.
                        MySQLString &= ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        If dataRecord.DueDate <> "" Then
                            ' DueDate is parsed into a DateTime. Bad text throws before anything
                            ' of this receipt is written.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dataRecord.DueDate))
                            ' DueDate is skip-if-empty, so an empty value keeps the stored due
                            ' date.
                            MySQLString &= ",DueDate=@DueDate"
                        End If
                        If dataRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", dataRecord.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", System.Convert.DBNull)
                        End If
                        ' SalesRepRef_ListID is always assigned.
                        MySQLString &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        If dataRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", dataRecord.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", System.Convert.DBNull)
                        End If
                        ' SalesRepRef_FullName is always assigned. With both sales-rep fields
                        ' empty, the stored sales rep is cleared.
                        MySQLString &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        If dataRecord.ShipDate <> "" Then
                            ' ShipDate is parsed into a DateTime the same way as TxnDate and
                            ' DueDate.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(dataRecord.ShipDate))
                            ' ShipDate is skip-if-empty, like the other dates in this statement.
                            MySQLString &= ",ShipDate=@ShipDate"
                        End If
                        If dataRecord.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", dataRecord.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", System.Convert.DBNull)
                        End If
                        ' ShipMethodRef_ListID is always assigned.
                        MySQLString &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If dataRecord.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", dataRecord.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", System.Convert.DBNull)
                        End If
                        ' ShipMethodRef_FullName is always assigned.
                        MySQLString &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        If dataRecord.FOB <> "" Then
                            ' FOB is bound as text with no parsing.
                            .Parameters.AddWithValue("@FOB", dataRecord.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", System.Convert.DBNull)
                        End If
                        ' FOB is always assigned, so an empty FOB clears the stored one.
                        MySQLString &= ",FOB=@FOB"
                        If dataRecord.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the current culture's decimal and group
                            ' separators. Text formatted for another culture may throw or parse to
                            ' a different value.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(dataRecord.Subtotal))
                            ' Example: under a culture that uses "." for decimals and "," for
                            ' groups, Subtotal "1,234.50" is bound as the decimal 1234.50.
                            MySQLString &= ",Subtotal=@Subtotal"
                        End If
                        If dataRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", dataRecord.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", System.Convert.DBNull)
                        End If
                        ' ItemSalesTaxRef_ListID is always assigned.
                        MySQLString &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If dataRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", dataRecord.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", System.Convert.DBNull)
                        End If
                        ' ItemSalesTaxRef_FullName is always assigned, so the pair is cleared when
                        ' the source names no sales-tax item.
                        MySQLString &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        If dataRecord.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as written, so "7.25" is bound as 7.25, not
                            ' as the fraction 0.0725.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(dataRecord.SalesTaxPercentage))
                            ' SalesTaxPercentage is skip-if-empty, so a blank value keeps the
                            ' stored rate.
                            MySQLString &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If dataRecord.SalesTaxTotal <> "" Then
                            ' SalesTaxTotal is parsed as a decimal under the same culture rules as
                            ' Subtotal.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(dataRecord.SalesTaxTotal))
                            MySQLString &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If dataRecord.TotalAmount <> "" Then
                            ' TotalAmount is parsed as a decimal; "99.90" is bound as 99.90,
                            ' keeping both decimal places.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dataRecord.TotalAmount))
                            ' TotalAmount is skip-if-empty, so a receipt without a total keeps the
                            ' stored amount.
                            MySQLString &= ",TotalAmount=@TotalAmount"
                        End If
                        ' Currency, exchange rate and home-currency amount follow the
                        ' skip-if-empty rule, not the NULL rule of the reference columns above. An
                        ' empty value keeps what is already stored.
                        If dataRecord.CurrencyRef_ListID <> "" Then
                            ' The currency ListID is bound as text when present.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dataRecord.CurrencyRef_ListID)
                            MySQLString &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If dataRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dataRecord.CurrencyRef_FullName)
                            MySQLString &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If dataRecord.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed as a decimal. "1.2345" keeps all four decimal
                            ' places, because Decimal holds exact decimal digits.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dataRecord.ExchangeRate))
                            MySQLString &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If dataRecord.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is parsed as a decimal, like TotalAmount.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dataRecord.TotalAmountInHomeCurrency))
                            MySQLString &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If dataRecord.Memo <> "" Then
                            ' Memo is bound as text with no length check here.
                            .Parameters.AddWithValue("@Memo", dataRecord.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", System.Convert.DBNull)
                        End If
                        ' Memo is always assigned, so an empty memo clears a stored one.
                        MySQLString &= ",Memo=@Memo"
                        If dataRecord.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", dataRecord.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", System.Convert.DBNull)
                        End If
                        ' CustomerMsgRef_ListID is always assigned.
                        MySQLString &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        If dataRecord.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", dataRecord.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", System.Convert.DBNull)
                        End If
                        ' CustomerMsgRef_FullName is always assigned.
                        MySQLString &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        If dataRecord.IsToBePrinted <> "" Then
                            ' IsToBePrinted follows the same True/False text rule as IsPending.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dataRecord.IsToBePrinted))
                            ' Skip-if-empty: a blank value keeps the stored flag.
                            MySQLString &= ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If dataRecord.IsToBeEmailed <> "" Then
                            ' IsToBeEmailed follows the same True/False text rule.
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(dataRecord.IsToBeEmailed))
                            ' Skip-if-empty, like the other flags.
                            MySQLString &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If dataRecord.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded follows the same True/False text rule.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(dataRecord.IsTaxIncluded))
                            ' Skip-if-empty, like the other flags.
                            MySQLString &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", dataRecord.CustSalesTaxCodeRef_ListID)
                            ' CustSalesTaxCodeRef and DepositToAccountRef are skip-if-empty,
                            ' unlike the customer, class and template references above, which are
                            ' set to NULL when empty.
                            MySQLString &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", dataRecord.CustSalesTaxCodeRef_FullName)
                            MySQLString &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        If dataRecord.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dataRecord.DepositToAccountRef_ListID)
                            ' DepositToAccountRef_ListID is written only when present.
                            MySQLString &= ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If dataRecord.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dataRecord.DepositToAccountRef_FullName)
                            ' DepositToAccountRef_FullName is written only when present,
                            ' independently of its ListID.
                            MySQLString &= ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        ' All card-transaction columns follow the skip-if-empty rule. An update
                        ' with these fields blank leaves the stored card data as it was.
                        If dataRecord.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dataRecord.CCTII_CreditCardNumber)
                            ' The card number is bound as the given text, with no parsing.
                            MySQLString &= ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If dataRecord.CCTII_ExpirationMonth <> "" Then
                            ' Example: expiration month "07" parses to 7. "7a" throws and skips
                            ' the whole receipt.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dataRecord.CCTII_ExpirationMonth))
                            MySQLString &= ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If dataRecord.CCTII_ExpirationYear <> "" Then
                            ' The expiration year is parsed to Int32, so a four-digit year is
                            ' bound as that number.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dataRecord.CCTII_ExpirationYear))
                            MySQLString &= ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If dataRecord.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dataRecord.CCTII_NameOnCard)
                            ' The name on the card is bound as text when present.
                            MySQLString &= ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If dataRecord.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dataRecord.CCTII_CreditCardAddress)
                            ' The card address is bound as text when present.
                            MySQLString &= ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If dataRecord.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dataRecord.CCTII_CreditCardPostalCode)
                            ' The card postal code is bound as text, so its exact form is kept.
                            MySQLString &= ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If dataRecord.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dataRecord.CCTII_CommercialCardCode)
                            MySQLString &= ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If dataRecord.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dataRecord.CCTII_TransactionMode)
                            MySQLString &= ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If dataRecord.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dataRecord.CCTII_CreditCardTxnType)
                            MySQLString &= ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If dataRecord.CCTRI_ResultCode <> "" Then
                            ' ResultCode is parsed to Int32; "0" is bound as 0.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dataRecord.CCTRI_ResultCode))
                            MySQLString &= ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If dataRecord.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dataRecord.CCTRI_ResultMessage)
                            ' ResultMessage is bound as text when present.
                            MySQLString &= ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If dataRecord.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dataRecord.CCTRI_CreditCardTransID)
                            ' The transaction ID is kept as text, not parsed.
                            MySQLString &= ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If dataRecord.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dataRecord.CCTRI_MerchantAccountNumber)
                            MySQLString &= ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If dataRecord.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dataRecord.CCTRI_AuthorizationCode)
                            ' AuthorizationCode is kept as text, not parsed.
                            MySQLString &= ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If dataRecord.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dataRecord.CCTRI_AVSStreet)
                            MySQLString &= ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If dataRecord.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dataRecord.CCTRI_AVSZip)
                            MySQLString &= ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If dataRecord.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dataRecord.CCTRI_CardSecurityCodeMatch)
                            MySQLString &= ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dataRecord.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dataRecord.CCTRI_ReconBatchID)
                            ' ReconBatchID is kept as text, not parsed.
                            MySQLString &= ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If dataRecord.CCTRI_PaymentGroupingCode <> "" Then
                            ' PaymentGroupingCode is parsed to Int32, with the same throw rules as
                            ' the other integer fields.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dataRecord.CCTRI_PaymentGroupingCode))
                            MySQLString &= ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If dataRecord.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dataRecord.CCTRI_PaymentStatus)
                            MySQLString &= ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If dataRecord.CCTRI_TxnAuthorizationTime <> "" Then
                            ' TxnAuthorizationTime is parsed into a DateTime like the other time
                            ' fields.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dataRecord.CCTRI_TxnAuthorizationTime))
                            MySQLString &= ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If dataRecord.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' Example: a stamp of "3000000000" is above Int32.MaxValue
                            ' (2147483647), so Integer.Parse throws an OverflowException and the
                            ' receipt is skipped.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dataRecord.CCTRI_TxnAuthorizationStamp))
                            MySQLString &= ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dataRecord.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dataRecord.CCTRI_ClientTransID)
                            ' ClientTransID is bound as text when present.
                            MySQLString &= ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        If dataRecord.Other <> "" Then
                            .Parameters.AddWithValue("@Other", dataRecord.Other)
                        Else
                            .Parameters.AddWithValue("@Other", System.Convert.DBNull)
                        End If
                        ' Other is always assigned, as text or NULL.
                        MySQLString &= ",Other=@Other"
                        ' ExternalGUID is only written when present. An empty value never
                        ' overwrites a stored one.
                        If dataRecord.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dataRecord.ExternalGUID)
                            MySQLString &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If dataRecord.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dataRecord.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        ' CustomField1 is always in the SET list; an empty value writes NULL.
                        MySQLString &= ",CustomField1=@CustomField1"
                        If dataRecord.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dataRecord.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField2=@CustomField2"
                        If dataRecord.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dataRecord.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField3=@CustomField3"
                        If dataRecord.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dataRecord.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        ' CustomField4 follows the same always-assigned rule.
                        MySQLString &= ",CustomField4=@CustomField4"
                        If dataRecord.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dataRecord.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField5=@CustomField5"
                        If dataRecord.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dataRecord.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField6=@CustomField6"
                        If dataRecord.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dataRecord.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField7=@CustomField7"
                        If dataRecord.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dataRecord.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        ' CustomField8 follows the same always-assigned rule.
                        MySQLString &= ",CustomField8=@CustomField8"
                        If dataRecord.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dataRecord.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField9=@CustomField9"
                        If dataRecord.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dataRecord.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField10=@CustomField10"
                        If dataRecord.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dataRecord.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField11=@CustomField11"
                        If dataRecord.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dataRecord.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        ' CustomField12 follows the same always-assigned rule.
                        MySQLString &= ",CustomField12=@CustomField12"
                        If dataRecord.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dataRecord.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField13=@CustomField13"
                        If dataRecord.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dataRecord.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        MySQLString &= ",CustomField14=@CustomField14"
                        If dataRecord.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dataRecord.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        ' With CustomField15, all fifteen custom columns are assigned on every
                        ' update, and empty ones become NULL.
                        MySQLString &= ",CustomField15=@CustomField15"
                        ' UserData is only written when present, so an empty value keeps the
                        ' stored text.
                        If dataRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", dataRecord.UserData)
                            MySQLString &= ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified present, the text reads
                        ' "UPDATE salesreceipt Set ,TimeModified=@TimeModified,..." and becomes
                        ' "UPDATE salesreceipt Set TimeModified=@TimeModified,...". With
                        ' TimeCreated present there is no match and nothing changes. Fifty-six
                        ' columns are assigned in every case, so the SET list is never empty.
                        MySQLString = MySQLString.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        ' TxnID is bound as a parameter for the WHERE match.
                        If dataRecord.TxnID <> "" Then
                            ' Bound under the same @TxnID name that the WHERE clause uses.
                            .Parameters.AddWithValue("@TxnID", dataRecord.TxnID)
                            ' The WHERE clause is the last text appended; nothing follows it in
                            ' the statement.
                            MySQLString &= " WHERE TxnID=@TxnID"
                        End If
                        ' The connection and the SQL text are set only after all parameters are
                        ' added. The command has no text until this point.
                        .Connection = oConnMySQL
                        ' CommandType.Text runs the string as a SQL statement rather than as a
                        ' stored procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText receives the finished string, with every placeholder already
                        ' bound.
                        .CommandText = MySQLString
                    End With
                    ' The affected-row count returned here is not checked, so the update is
                    ' counted in gRowsUpdated even if no row matched.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed after it runs. The next statement builds a new one.
                    commandMySQL.Dispose()
                    ' Incremented only after ExecuteNonQuery returns, so a statement that throws
                    ' is never counted as updated.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Reset so the insert's column list starts empty for this receipt.
                    tempSQLFieldStr = ""
                    ' Reset together with the field list, keeping the two in step.
                    tempSQLValueStr = ""
                    ' The field and value lists are built in the same order, so the nth column
                    ' pairs with the nth placeholder. Any new field must be appended to both lists
                    ' in the same position.
                    MySQLString = "INSERT INTO salesreceipt ( "
                    ' The insert gets its own new command, built the same way as the update
                    ' command.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        ' Starts the insert with no bound parameters.
                        .Parameters.Clear()
                        ' The INSERT column list starts with TxnID and no comma, and every later
                        ' column brings its own leading comma. The statement is therefore well
                        ' formed only when TxnID is non-empty.
                        If dataRecord.TxnID <> "" Then
                            ' TxnID is bound as text.
                            .Parameters.AddWithValue("@TxnID", dataRecord.TxnID)
                            ' TxnID is the only insert column written without a leading comma.
                            tempSQLFieldStr &= "TxnID"
                            tempSQLValueStr &= "@TxnID"
                        End If
                        If dataRecord.TimeCreated <> "" Then
                            ' TimeCreated follows TxnID here, so it carries a leading comma,
                            ' unlike in the update.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dataRecord.TimeCreated))
                            tempSQLFieldStr &= ",TimeCreated"
                            tempSQLValueStr &= ",@TimeCreated"
                        End If
                        If dataRecord.TimeModified <> "" Then
                            ' TimeModified is parsed into a DateTime. Bad text throws before the
                            ' insert runs.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dataRecord.TimeModified))
                            tempSQLFieldStr &= ",TimeModified"
                            tempSQLValueStr &= ",@TimeModified"
                        End If
                        If dataRecord.EditSequence <> "" Then
                            ' EditSequence is bound as the source text.
                            .Parameters.AddWithValue("@EditSequence", dataRecord.EditSequence)
                            tempSQLFieldStr &= ",EditSequence"
                            tempSQLValueStr &= ",@EditSequence"
                        End If
                        If dataRecord.TxnNumber <> "" Then
                            ' TxnNumber is parsed to Int32 under the same rules as in the update.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dataRecord.TxnNumber))
                            tempSQLFieldStr &= ",TxnNumber"
                            tempSQLValueStr &= ",@TxnNumber"
                        End If
                        ' On insert, an empty field is left out of the column list entirely, so
                        ' the column's table default applies. This differs from the update branch,
                        ' where the same field is set to NULL.
                        If dataRecord.CustomerRef_ListID <> "" Then
                            ' CustomerRef_ListID is written only when present.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dataRecord.CustomerRef_ListID)
                            tempSQLFieldStr &= ",CustomerRef_ListID"
                            tempSQLValueStr &= ",@CustomerRef_ListID"
                        End If
                        If dataRecord.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dataRecord.CustomerRef_FullName)
                            tempSQLFieldStr &= ",CustomerRef_FullName"
                            tempSQLValueStr &= ",@CustomerRef_FullName"
                        End If
                        If dataRecord.ClassRef_ListID <> "" Then
                            ' A receipt with no class gets no ClassRef columns in the insert.
                            .Parameters.AddWithValue("@ClassRef_ListID", dataRecord.ClassRef_ListID)
                            tempSQLFieldStr &= ",ClassRef_ListID"
                            tempSQLValueStr &= ",@ClassRef_ListID"
                        End If
                        If dataRecord.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dataRecord.ClassRef_FullName)
                            tempSQLFieldStr &= ",ClassRef_FullName"
                            tempSQLValueStr &= ",@ClassRef_FullName"
                        End If
                        If dataRecord.TemplateRef_ListID <> "" Then
                            ' TemplateRef_ListID is written only when present.
                            .Parameters.AddWithValue("@TemplateRef_ListID", dataRecord.TemplateRef_ListID)
                            tempSQLFieldStr &= ",TemplateRef_ListID"
                            tempSQLValueStr &= ",@TemplateRef_ListID"
                        End If
                        If dataRecord.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", dataRecord.TemplateRef_FullName)
                            tempSQLFieldStr &= ",TemplateRef_FullName"
                            tempSQLValueStr &= ",@TemplateRef_FullName"
                        End If
                        If dataRecord.TxnDate <> "" Then
                            ' TxnDate is parsed into a DateTime and left out when empty.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dataRecord.TxnDate))
                            tempSQLFieldStr &= ",TxnDate"
                            tempSQLValueStr &= ",@TxnDate"
                        End If
                        If dataRecord.RefNumber <> "" Then
                            ' RefNumber is bound as text, so leading zeros are kept on insert too.
                            .Parameters.AddWithValue("@RefNumber", dataRecord.RefNumber)
                            tempSQLFieldStr &= ",RefNumber"
                            tempSQLValueStr &= ",@RefNumber"
                        End If
                        If dataRecord.BillAddress_Addr1 <> "" Then
                            ' Example: a receipt with only Addr1 and City filled adds just those
                            ' two bill-address columns; the other eight take their defaults.
                            .Parameters.AddWithValue("@BillAddress_Addr1", dataRecord.BillAddress_Addr1)
                            tempSQLFieldStr &= ",BillAddress_Addr1"
                            tempSQLValueStr &= ",@BillAddress_Addr1"
                        End If
                        If dataRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", dataRecord.BillAddress_Addr2)
                            tempSQLFieldStr &= ",BillAddress_Addr2"
                            tempSQLValueStr &= ",@BillAddress_Addr2"
                        End If
                        If dataRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", dataRecord.BillAddress_Addr3)
                            tempSQLFieldStr &= ",BillAddress_Addr3"
                            tempSQLValueStr &= ",@BillAddress_Addr3"
                        End If
                        If dataRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", dataRecord.BillAddress_Addr4)
                            tempSQLFieldStr &= ",BillAddress_Addr4"
                            tempSQLValueStr &= ",@BillAddress_Addr4"
                        End If
                        If dataRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", dataRecord.BillAddress_Addr5)
                            tempSQLFieldStr &= ",BillAddress_Addr5"
                            tempSQLValueStr &= ",@BillAddress_Addr5"
                        End If
                        If dataRecord.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", dataRecord.BillAddress_City)
                            tempSQLFieldStr &= ",BillAddress_City"
                            tempSQLValueStr &= ",@BillAddress_City"
                        End If
                        If dataRecord.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", dataRecord.BillAddress_State)
                            tempSQLFieldStr &= ",BillAddress_State"
                            tempSQLValueStr &= ",@BillAddress_State"
                        End If
                        If dataRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", dataRecord.BillAddress_PostalCode)
                            tempSQLFieldStr &= ",BillAddress_PostalCode"
                            tempSQLValueStr &= ",@BillAddress_PostalCode"
                        End If
                        If dataRecord.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", dataRecord.BillAddress_Country)
                            tempSQLFieldStr &= ",BillAddress_Country"
                            tempSQLValueStr &= ",@BillAddress_Country"
                        End If
                        If dataRecord.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", dataRecord.BillAddress_Note)
                            tempSQLFieldStr &= ",BillAddress_Note"
                            tempSQLValueStr &= ",@BillAddress_Note"
                        End If
                        If dataRecord.ShipAddress_Addr1 <> "" Then
                            ' The ship-address columns follow the same leave-out-when-empty rule
                            ' as the bill address.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", dataRecord.ShipAddress_Addr1)
                            tempSQLFieldStr &= ",ShipAddress_Addr1"
                            tempSQLValueStr &= ",@ShipAddress_Addr1"
                        End If
                        If dataRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", dataRecord.ShipAddress_Addr2)
                            tempSQLFieldStr &= ",ShipAddress_Addr2"
                            tempSQLValueStr &= ",@ShipAddress_Addr2"
                        End If
                        If dataRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", dataRecord.ShipAddress_Addr3)
                            tempSQLFieldStr &= ",ShipAddress_Addr3"
                            tempSQLValueStr &= ",@ShipAddress_Addr3"
                        End If
                        If dataRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", dataRecord.ShipAddress_Addr4)
                            tempSQLFieldStr &= ",ShipAddress_Addr4"
                            tempSQLValueStr &= ",@ShipAddress_Addr4"
                        End If
                        If dataRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", dataRecord.ShipAddress_Addr5)
                            tempSQLFieldStr &= ",ShipAddress_Addr5"
                            tempSQLValueStr &= ",@ShipAddress_Addr5"
                        End If
                        If dataRecord.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", dataRecord.ShipAddress_City)
                            tempSQLFieldStr &= ",ShipAddress_City"
                            tempSQLValueStr &= ",@ShipAddress_City"
                        End If
                        If dataRecord.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", dataRecord.ShipAddress_State)
                            tempSQLFieldStr &= ",ShipAddress_State"
                            tempSQLValueStr &= ",@ShipAddress_State"
                        End If
                        If dataRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", dataRecord.ShipAddress_PostalCode)
                            tempSQLFieldStr &= ",ShipAddress_PostalCode"
                            tempSQLValueStr &= ",@ShipAddress_PostalCode"
                        End If
                        If dataRecord.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", dataRecord.ShipAddress_Country)
                            tempSQLFieldStr &= ",ShipAddress_Country"
                            tempSQLValueStr &= ",@ShipAddress_Country"
                        End If
                        If dataRecord.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", dataRecord.ShipAddress_Note)
                            tempSQLFieldStr &= ",ShipAddress_Note"
                            tempSQLValueStr &= ",@ShipAddress_Note"
                        End If
                        If dataRecord.IsPending <> "" Then
                            ' IsPending must be "True" or "False" text, as in the update.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dataRecord.IsPending))
                            tempSQLFieldStr &= ",IsPending"
                            tempSQLValueStr &= ",@IsPending"
                        End If
                        If dataRecord.CheckNumber <> "" Then
                            ' CheckNumber is bound as text when present.
                            .Parameters.AddWithValue("@CheckNumber", dataRecord.CheckNumber)
                            tempSQLFieldStr &= ",CheckNumber"
                            tempSQLValueStr &= ",@CheckNumber"
                        End If
                        If dataRecord.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dataRecord.PaymentMethodRef_ListID)
                            tempSQLFieldStr &= ",PaymentMethodRef_ListID"
                            tempSQLValueStr &= ",@PaymentMethodRef_ListID"
                        End If
                        If dataRecord.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dataRecord.PaymentMethodRef_FullName)
                            tempSQLFieldStr &= ",PaymentMethodRef_FullName"
                            tempSQLValueStr &= ",@PaymentMethodRef_FullName"
                        End If
                        If dataRecord.DueDate <> "" Then
                            ' DueDate is parsed into a DateTime when present.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dataRecord.DueDate))
                            tempSQLFieldStr &= ",DueDate"
                            tempSQLValueStr &= ",@DueDate"
                        End If
                        If dataRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", dataRecord.SalesRepRef_ListID)
                            tempSQLFieldStr &= ",SalesRepRef_ListID"
                            tempSQLValueStr &= ",@SalesRepRef_ListID"
                        End If
                        If dataRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", dataRecord.SalesRepRef_FullName)
                            tempSQLFieldStr &= ",SalesRepRef_FullName"
                            tempSQLValueStr &= ",@SalesRepRef_FullName"
                        End If
                        If dataRecord.ShipDate <> "" Then
                            ' ShipDate is parsed into a DateTime when present.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(dataRecord.ShipDate))
                            tempSQLFieldStr &= ",ShipDate"
                            tempSQLValueStr &= ",@ShipDate"
                        End If
                        If dataRecord.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", dataRecord.ShipMethodRef_ListID)
                            tempSQLFieldStr &= ",ShipMethodRef_ListID"
                            tempSQLValueStr &= ",@ShipMethodRef_ListID"
                        End If
                        If dataRecord.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", dataRecord.ShipMethodRef_FullName)
                            tempSQLFieldStr &= ",ShipMethodRef_FullName"
                            tempSQLValueStr &= ",@ShipMethodRef_FullName"
                        End If
                        If dataRecord.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", dataRecord.FOB)
                            tempSQLFieldStr &= ",FOB"
                            tempSQLValueStr &= ",@FOB"
                        End If
                        If dataRecord.Subtotal <> "" Then
                            ' Subtotal is parsed as a decimal under the current culture.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(dataRecord.Subtotal))
                            tempSQLFieldStr &= ",Subtotal"
                            tempSQLValueStr &= ",@Subtotal"
                        End If
                        If dataRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", dataRecord.ItemSalesTaxRef_ListID)
                            tempSQLFieldStr &= ",ItemSalesTaxRef_ListID"
                            tempSQLValueStr &= ",@ItemSalesTaxRef_ListID"
                        End If
                        If dataRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", dataRecord.ItemSalesTaxRef_FullName)
                            tempSQLFieldStr &= ",ItemSalesTaxRef_FullName"
                            tempSQLValueStr &= ",@ItemSalesTaxRef_FullName"
                        End If
                        If dataRecord.SalesTaxPercentage <> "" Then
                            ' SalesTaxPercentage is stored as written, so "7.25" is bound as 7.25.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(dataRecord.SalesTaxPercentage))
                            tempSQLFieldStr &= ",SalesTaxPercentage"
                            tempSQLValueStr &= ",@SalesTaxPercentage"
                        End If
                        If dataRecord.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(dataRecord.SalesTaxTotal))
                            tempSQLFieldStr &= ",SalesTaxTotal"
                            tempSQLValueStr &= ",@SalesTaxTotal"
                        End If
                        If dataRecord.TotalAmount <> "" Then
                            ' TotalAmount is parsed as a decimal when present.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dataRecord.TotalAmount))
                            tempSQLFieldStr &= ",TotalAmount"
                            tempSQLValueStr &= ",@TotalAmount"
                        End If
                        If dataRecord.CurrencyRef_ListID <> "" Then
                            ' The currency ListID is bound as text when present.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dataRecord.CurrencyRef_ListID)
                            tempSQLFieldStr &= ",CurrencyRef_ListID"
                            tempSQLValueStr &= ",@CurrencyRef_ListID"
                        End If
                        If dataRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dataRecord.CurrencyRef_FullName)
                            tempSQLFieldStr &= ",CurrencyRef_FullName"
                            tempSQLValueStr &= ",@CurrencyRef_FullName"
                        End If
                        If dataRecord.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed as a decimal, keeping its exact digits.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dataRecord.ExchangeRate))
                            tempSQLFieldStr &= ",ExchangeRate"
                            tempSQLValueStr &= ",@ExchangeRate"
                        End If
                        If dataRecord.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is parsed as a decimal when present.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dataRecord.TotalAmountInHomeCurrency))
                            tempSQLFieldStr &= ",TotalAmountInHomeCurrency"
                            tempSQLValueStr &= ",@TotalAmountInHomeCurrency"
                        End If
                        If dataRecord.Memo <> "" Then
                            ' Memo is left out when empty, so the column default applies.
                            .Parameters.AddWithValue("@Memo", dataRecord.Memo)
                            tempSQLFieldStr &= ",Memo"
                            tempSQLValueStr &= ",@Memo"
                        End If
                        If dataRecord.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", dataRecord.CustomerMsgRef_ListID)
                            tempSQLFieldStr &= ",CustomerMsgRef_ListID"
                            tempSQLValueStr &= ",@CustomerMsgRef_ListID"
                        End If
                        If dataRecord.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", dataRecord.CustomerMsgRef_FullName)
                            tempSQLFieldStr &= ",CustomerMsgRef_FullName"
                            tempSQLValueStr &= ",@CustomerMsgRef_FullName"
                        End If
                        If dataRecord.IsToBePrinted <> "" Then
                            ' IsToBePrinted uses the same True/False text rule.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dataRecord.IsToBePrinted))
                            tempSQLFieldStr &= ",IsToBePrinted"
                            tempSQLValueStr &= ",@IsToBePrinted"
                        End If
                        If dataRecord.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(dataRecord.IsToBeEmailed))
                            tempSQLFieldStr &= ",IsToBeEmailed"
                            tempSQLValueStr &= ",@IsToBeEmailed"
                        End If
                        If dataRecord.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(dataRecord.IsTaxIncluded))
                            tempSQLFieldStr &= ",IsTaxIncluded"
                            tempSQLValueStr &= ",@IsTaxIncluded"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_ListID <> "" Then
                            ' The customer tax code ListID is written only when present.
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", dataRecord.CustSalesTaxCodeRef_ListID)
                            tempSQLFieldStr &= ",CustSalesTaxCodeRef_ListID"
                            tempSQLValueStr &= ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If dataRecord.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", dataRecord.CustSalesTaxCodeRef_FullName)
                            tempSQLFieldStr &= ",CustSalesTaxCodeRef_FullName"
                            tempSQLValueStr &= ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If dataRecord.DepositToAccountRef_ListID <> "" Then
                            ' DepositToAccountRef_ListID is written only when present.
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dataRecord.DepositToAccountRef_ListID)
                            tempSQLFieldStr &= ",DepositToAccountRef_ListID"
                            tempSQLValueStr &= ",@DepositToAccountRef_ListID"
                        End If
                        If dataRecord.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dataRecord.DepositToAccountRef_FullName)
                            tempSQLFieldStr &= ",DepositToAccountRef_FullName"
                            tempSQLValueStr &= ",@DepositToAccountRef_FullName"
                        End If
                        If dataRecord.CCTII_CreditCardNumber <> "" Then
                            ' The card number is bound as the given text.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dataRecord.CCTII_CreditCardNumber)
                            tempSQLFieldStr &= ",CCTII_CreditCardNumber"
                            tempSQLValueStr &= ",@CCTII_CreditCardNumber"
                        End If
                        If dataRecord.CCTII_ExpirationMonth <> "" Then
                            ' The expiration month is parsed to Int32; "07" is bound as 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dataRecord.CCTII_ExpirationMonth))
                            tempSQLFieldStr &= ",CCTII_ExpirationMonth"
                            tempSQLValueStr &= ",@CCTII_ExpirationMonth"
                        End If
                        If dataRecord.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dataRecord.CCTII_ExpirationYear))
                            tempSQLFieldStr &= ",CCTII_ExpirationYear"
                            tempSQLValueStr &= ",@CCTII_ExpirationYear"
                        End If
                        If dataRecord.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dataRecord.CCTII_NameOnCard)
                            tempSQLFieldStr &= ",CCTII_NameOnCard"
                            tempSQLValueStr &= ",@CCTII_NameOnCard"
                        End If
                        If dataRecord.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dataRecord.CCTII_CreditCardAddress)
                            tempSQLFieldStr &= ",CCTII_CreditCardAddress"
                            tempSQLValueStr &= ",@CCTII_CreditCardAddress"
                        End If
                        If dataRecord.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dataRecord.CCTII_CreditCardPostalCode)
                            tempSQLFieldStr &= ",CCTII_CreditCardPostalCode"
                            tempSQLValueStr &= ",@CCTII_CreditCardPostalCode"
                        End If
                        If dataRecord.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dataRecord.CCTII_CommercialCardCode)
                            tempSQLFieldStr &= ",CCTII_CommercialCardCode"
                            tempSQLValueStr &= ",@CCTII_CommercialCardCode"
                        End If
                        If dataRecord.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dataRecord.CCTII_TransactionMode)
                            tempSQLFieldStr &= ",CCTII_TransactionMode"
                            tempSQLValueStr &= ",@CCTII_TransactionMode"
                        End If
                        If dataRecord.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dataRecord.CCTII_CreditCardTxnType)
                            tempSQLFieldStr &= ",CCTII_CreditCardTxnType"
                            tempSQLValueStr &= ",@CCTII_CreditCardTxnType"
                        End If
                        If dataRecord.CCTRI_ResultCode <> "" Then
                            ' ResultCode is parsed to Int32 when present.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dataRecord.CCTRI_ResultCode))
                            tempSQLFieldStr &= ",CCTRI_ResultCode"
                            tempSQLValueStr &= ",@CCTRI_ResultCode"
                        End If
                        If dataRecord.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dataRecord.CCTRI_ResultMessage)
                            tempSQLFieldStr &= ",CCTRI_ResultMessage"
                            tempSQLValueStr &= ",@CCTRI_ResultMessage"
                        End If
                        If dataRecord.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dataRecord.CCTRI_CreditCardTransID)
                            tempSQLFieldStr &= ",CCTRI_CreditCardTransID"
                            tempSQLValueStr &= ",@CCTRI_CreditCardTransID"
                        End If
                        If dataRecord.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dataRecord.CCTRI_MerchantAccountNumber)
                            tempSQLFieldStr &= ",CCTRI_MerchantAccountNumber"
                            tempSQLValueStr &= ",@CCTRI_MerchantAccountNumber"
                        End If
                        If dataRecord.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dataRecord.CCTRI_AuthorizationCode)
                            tempSQLFieldStr &= ",CCTRI_AuthorizationCode"
                            tempSQLValueStr &= ",@CCTRI_AuthorizationCode"
                        End If
                        If dataRecord.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dataRecord.CCTRI_AVSStreet)
                            tempSQLFieldStr &= ",CCTRI_AVSStreet"
                            tempSQLValueStr &= ",@CCTRI_AVSStreet"
                        End If
                        If dataRecord.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dataRecord.CCTRI_AVSZip)
                            tempSQLFieldStr &= ",CCTRI_AVSZip"
                            tempSQLValueStr &= ",@CCTRI_AVSZip"
                        End If
                        If dataRecord.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dataRecord.CCTRI_CardSecurityCodeMatch)
                            tempSQLFieldStr &= ",CCTRI_CardSecurityCodeMatch"
                            tempSQLValueStr &= ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If dataRecord.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dataRecord.CCTRI_ReconBatchID)
                            tempSQLFieldStr &= ",CCTRI_ReconBatchID"
                            tempSQLValueStr &= ",@CCTRI_ReconBatchID"
                        End If
                        If dataRecord.CCTRI_PaymentGroupingCode <> "" Then
                            ' PaymentGroupingCode is parsed to Int32 when present.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dataRecord.CCTRI_PaymentGroupingCode))
                            tempSQLFieldStr &= ",CCTRI_PaymentGroupingCode"
                            tempSQLValueStr &= ",@CCTRI_PaymentGroupingCode"
                        End If
                        If dataRecord.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dataRecord.CCTRI_PaymentStatus)
                            tempSQLFieldStr &= ",CCTRI_PaymentStatus"
                            tempSQLValueStr &= ",@CCTRI_PaymentStatus"
                        End If
                        If dataRecord.CCTRI_TxnAuthorizationTime <> "" Then
                            ' TxnAuthorizationTime is parsed into a DateTime when present.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dataRecord.CCTRI_TxnAuthorizationTime))
                            tempSQLFieldStr &= ",CCTRI_TxnAuthorizationTime"
                            tempSQLValueStr &= ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If dataRecord.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The authorization stamp is parsed to Int32, so values above
                            ' 2147483647 throw.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dataRecord.CCTRI_TxnAuthorizationStamp))
                            tempSQLFieldStr &= ",CCTRI_TxnAuthorizationStamp"
                            tempSQLValueStr &= ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If dataRecord.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dataRecord.CCTRI_ClientTransID)
                            tempSQLFieldStr &= ",CCTRI_ClientTransID"
                            tempSQLValueStr &= ",@CCTRI_ClientTransID"
                        End If
                        If dataRecord.Other <> "" Then
                            ' Other is left out of the insert when empty.
                            .Parameters.AddWithValue("@Other", dataRecord.Other)
                            tempSQLFieldStr &= ",Other"
                            tempSQLValueStr &= ",@Other"
                        End If
                        If dataRecord.ExternalGUID <> "" Then
                            ' ExternalGUID is written only when present, as in the update.
                            .Parameters.AddWithValue("@ExternalGUID", dataRecord.ExternalGUID)
                            tempSQLFieldStr &= ",ExternalGUID"
                            tempSQLValueStr &= ",@ExternalGUID"
                        End If
                        ' CustomField1 to CustomField15 are always in the INSERT column list. An
                        ' empty value is sent as NULL rather than left to the column default.
                        If dataRecord.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dataRecord.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                        End If
                        ' CustomField1 is appended to the column list whether a value or NULL was
                        ' bound.
                        tempSQLFieldStr &= ",CustomField1"
                        tempSQLValueStr &= ",@CustomField1"
                        If dataRecord.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dataRecord.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField2"
                        tempSQLValueStr &= ",@CustomField2"
                        If dataRecord.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dataRecord.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField3"
                        tempSQLValueStr &= ",@CustomField3"
                        If dataRecord.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dataRecord.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                        End If
                        ' CustomField4 is always listed, like every custom field.
                        tempSQLFieldStr &= ",CustomField4"
                        tempSQLValueStr &= ",@CustomField4"
                        If dataRecord.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dataRecord.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField5"
                        tempSQLValueStr &= ",@CustomField5"
                        If dataRecord.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dataRecord.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField6"
                        tempSQLValueStr &= ",@CustomField6"
                        If dataRecord.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dataRecord.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField7"
                        tempSQLValueStr &= ",@CustomField7"
                        If dataRecord.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dataRecord.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                        End If
                        ' CustomField8 is always listed.
                        tempSQLFieldStr &= ",CustomField8"
                        tempSQLValueStr &= ",@CustomField8"
                        If dataRecord.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dataRecord.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField9"
                        tempSQLValueStr &= ",@CustomField9"
                        If dataRecord.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dataRecord.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField10"
                        tempSQLValueStr &= ",@CustomField10"
                        If dataRecord.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dataRecord.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField11"
                        tempSQLValueStr &= ",@CustomField11"
                        If dataRecord.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dataRecord.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                        End If
                        ' CustomField12 is always listed.
                        tempSQLFieldStr &= ",CustomField12"
                        tempSQLValueStr &= ",@CustomField12"
                        If dataRecord.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dataRecord.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField13"
                        tempSQLValueStr &= ",@CustomField13"
                        If dataRecord.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dataRecord.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField14"
                        tempSQLValueStr &= ",@CustomField14"
                        If dataRecord.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dataRecord.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                        End If
                        tempSQLFieldStr &= ",CustomField15"
                        ' Example: with only TxnID set, the statement has 16 columns and 16
                        ' placeholders: TxnID plus CustomField1 to CustomField15.
                        tempSQLValueStr &= ",@CustomField15"
                        If dataRecord.UserData <> "" Then
                            ' UserData is written only when present.
                            .Parameters.AddWithValue("@UserData", dataRecord.UserData)
                            tempSQLFieldStr &= ",UserData"
                            tempSQLValueStr &= ",@UserData"
                        End If
                        ' For example, with only TxnID and TxnDate filled, this gives "INSERT INTO
                        ' salesreceipt ( TxnID,TxnDate,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TxnDate,@CustomField1,...,@CustomField15 )".
                        MySQLString &= tempSQLFieldStr & " ) VALUES ( " & tempSQLValueStr & " )"
                        ' Connection and text are assigned last, after the column and value lists
                        ' are complete.
                        .Connection = oConnMySQL
                        ' CommandType.Text runs the assembled string as a statement.
                        .CommandType = CommandType.Text
                        ' CommandText receives the full INSERT, with all placeholders already
                        ' bound.
                        .CommandText = MySQLString
                    End With
                    ' Any rejection by the server throws here. The Catch then logs the INSERT text
                    ' with its column list.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed after a successful insert.
                    commandMySQL.Dispose()
                    ' Incremented only after a successful insert, so failed rows are not counted
                    ' as added.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Progress counts both inserts and updates against gtotalRecord. Failed receipts
                ' are not counted, because both counters move only after a successful statement.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These totals grow only for receipts whose header write succeeded, because an
                ' exception above jumps past these lines.
                LineTotal = LineTotal + dataRecord.salesReceiptLineRetList.Count
                ' Only group rows are added here. Nested group lines never enter either total.
                LineGroupTotal = LineGroupTotal + dataRecord.salesReceiptLineGroupRetList.Count
            Catch ex As Exception
                ' The logged statement holds only the placeholder names such as @TxnID, not the
                ' values. The values travel as parameters. The loop continues with the next
                ' receipt after logging.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dataRecord.TxnID & ". " & MySQLString & " " & ex.Message, gMyName, False)
                ' Records the failure under TableNameQB with the exception message. The last
                ' argument is passed as an empty string.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        'SalesReceiptLineRet
        If gSupportSubTablesPopulate Then
            ' This pass runs over every receipt in the list, including any whose header write
            ' failed in the first pass. It runs only when gSupportSubTablesPopulate is set.
            For Each dataRecord As SalesReceipt In _salesReceiptList
                ' A receipt with no line rows is skipped entirely, so no delete runs for it and
                ' any stored lines for it are left in place.
                If dataRecord.salesReceiptLineRetList.Count > 0 Then
                    ' This Try covers the receipt's delete and all of its line inserts, so one bad
                    ' line ends the remaining lines of this receipt only.
                    Try
                        ' Cancellation is checked once per receipt, not per line. All rows of the
                        ' current receipt are finished before a cancel takes effect.
                        If (gCancel) Then
                            ' The cancel event is raised before leaving, as in the header pass.
                            RaiseEvent CancelEvent()
                            ' Return exits the whole method, so the group pass is skipped as well.
                            Return
                        End If
                        ' The receipt's existing line rows are deleted before its current lines
                        ' are inserted, so a rerun replaces them instead of adding duplicates. No
                        ' transaction covers the delete and the inserts. If an insert fails
                        ' partway, the rows written so far stay and the rest of this receipt's
                        ' lines are not written.
                        DeleteChildRecordFromDB("salesreceiptlineret", dataRecord.TxnID)
                        ' Announces the line table before this receipt's inserts. If a line fails,
                        ' the Catch runs instead and the closing empty name is not raised for this
                        ' receipt.
                        RaiseEvent ChildTableEvent("SalesReceiptLineRet")
                        ' The status is raised again for each receipt that has lines, not once per
                        ' pass.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")
                        ' LineCount restarts for each receipt, so the reported position is within
                        ' the current receipt.
                        Dim LineCount As Long = 0
                        ' Lines are inserted in list order, one statement per line.
                        For Each dataChildRecord As SalesReceiptLineRet In dataRecord.salesReceiptLineRetList
                            ' Incremented before the event, so the first line reports 1, not 0.
                            LineCount = LineCount + 1
                            ' CInt throws an OverflowException above Int32.MaxValue. For example,
                            ' with receipts of 3 and 2 lines, LineTotal is 5 and the first receipt
                            ' reports 1 of 5, 2 of 5, 3 of 5.
                            RaiseEvent ChildRecordEvent(CInt(LineCount), CInt(LineTotal))
                            ' Reset per line so one line's columns never carry into the next
                            ' statement.
                            tempSQLFieldStr = ""
                            ' Reset together with the column list.
                            tempSQLValueStr = ""
                            ' The column and value lists must grow in step. Each added field
                            ' appends to both lists in the same order.
                            MySQLString = "INSERT INTO salesreceiptlineret ( "
                            ' A new command for every line, so parameters from the previous line
                            ' are not reused.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                ' Starts each line with no bound parameters.
                                .Parameters.Clear()
                                ' TxnLineID opens the column list without a comma, so the INSERT
                                ' is well formed only when the line has a TxnLineID.
                                If dataChildRecord.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text.
                                    .Parameters.AddWithValue("@TxnLineID", dataChildRecord.TxnLineID)
                                    ' TxnLineID is the only line column without a leading comma.
                                    tempSQLFieldStr &= "TxnLineID"
                                    tempSQLValueStr &= "@TxnLineID"
                                End If
                                If dataChildRecord.ItemRef_ListID <> "" Then
                                    ' ItemRef_ListID is written only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", dataChildRecord.ItemRef_ListID)
                                    tempSQLFieldStr &= ",ItemRef_ListID"
                                    tempSQLValueStr &= ",@ItemRef_ListID"
                                End If
                                If dataChildRecord.ItemRef_FullName <> "" Then
                                    ' ItemRef_FullName is written only when present.
                                    .Parameters.AddWithValue("@ItemRef_FullName", dataChildRecord.ItemRef_FullName)
                                    tempSQLFieldStr &= ",ItemRef_FullName"
                                    tempSQLValueStr &= ",@ItemRef_FullName"
                                End If
                                ' An empty description is left out, so the column default applies.
                                If dataChildRecord.Desc <> "" Then
                                    ' The source field is Desc but the column and parameter are
                                    ' named Description.
                                    .Parameters.AddWithValue("@Description", dataChildRecord.Desc)
                                    ' The column name differs from the source field, so both names
                                    ' must change together if either is renamed.
                                    tempSQLFieldStr &= ",Description"
                                    tempSQLValueStr &= ",@Description"
                                End If
                                If dataChildRecord.Quantity <> "" Then
                                    ' Example: Quantity "2.5" is bound as the decimal 2.5, so
                                    ' fractional quantities are kept.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dataChildRecord.Quantity))
                                    tempSQLFieldStr &= ",Quantity"
                                    tempSQLValueStr &= ",@Quantity"
                                End If
                                If dataChildRecord.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text when present.
                                    .Parameters.AddWithValue("@UnitOfMeasure", dataChildRecord.UnitOfMeasure)
                                    tempSQLFieldStr &= ",UnitOfMeasure"
                                    tempSQLValueStr &= ",@UnitOfMeasure"
                                End If
                                If dataChildRecord.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit-set ListID is written only when present.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dataChildRecord.OverrideUOMSetRef_ListID)
                                    tempSQLFieldStr &= ",OverrideUOMSetRef_ListID"
                                    tempSQLValueStr &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If dataChildRecord.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dataChildRecord.OverrideUOMSetRef_FullName)
                                    tempSQLFieldStr &= ",OverrideUOMSetRef_FullName"
                                    tempSQLValueStr &= ",@OverrideUOMSetRef_FullName"
                                End If
                                If dataChildRecord.Rate <> "" Then
                                    ' Rate is parsed as a decimal when present.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(dataChildRecord.Rate))
                                    tempSQLFieldStr &= ",Rate"
                                    tempSQLValueStr &= ",@Rate"
                                End If
                                If dataChildRecord.RatePercent <> "" Then
                                    ' RatePercent is stored as written, so "10" is bound as 10,
                                    ' not 0.10.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(dataChildRecord.RatePercent))
                                    tempSQLFieldStr &= ",RatePercent"
                                    tempSQLValueStr &= ",@RatePercent"
                                End If
                                If dataChildRecord.ClassRef_ListID <> "" Then
                                    ' A line's ClassRef is written only when present.
                                    .Parameters.AddWithValue("@ClassRef_ListID", dataChildRecord.ClassRef_ListID)
                                    tempSQLFieldStr &= ",ClassRef_ListID"
                                    tempSQLValueStr &= ",@ClassRef_ListID"
                                End If
                                If dataChildRecord.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", dataChildRecord.ClassRef_FullName)
                                    tempSQLFieldStr &= ",ClassRef_FullName"
                                    tempSQLValueStr &= ",@ClassRef_FullName"
                                End If
                                ' Amounts are parsed as decimals with the current culture. Bad
                                ' text throws and ends this receipt's line inserts.
                                If dataChildRecord.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(dataChildRecord.Amount))
                                    ' An empty Amount is left out, so the column default applies.
                                    tempSQLFieldStr &= ",Amount"
                                    tempSQLValueStr &= ",@Amount"
                                End If
                                If dataChildRecord.TaxAmount <> "" Then
                                    ' TaxAmount is parsed as a decimal when present.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(dataChildRecord.TaxAmount))
                                    tempSQLFieldStr &= ",TaxAmount"
                                    tempSQLValueStr &= ",@TaxAmount"
                                End If
                                If dataChildRecord.InvSiteRef_ListID <> "" Then
                                    ' InvSiteRef_ListID is written only when present.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", dataChildRecord.InvSiteRef_ListID)
                                    tempSQLFieldStr &= ",InvSiteRef_ListID"
                                    tempSQLValueStr &= ",@InvSiteRef_ListID"
                                End If
                                If dataChildRecord.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", dataChildRecord.InvSiteRef_FullName)
                                    tempSQLFieldStr &= ",InvSiteRef_FullName"
                                    tempSQLValueStr &= ",@InvSiteRef_FullName"
                                End If
                                If dataChildRecord.InvSiteLocRef_ListID <> "" Then
                                    ' InvSiteLocRef_ListID is written only when present.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", dataChildRecord.InvSiteLocRef_ListID)
                                    tempSQLFieldStr &= ",InvSiteLocRef_ListID"
                                    tempSQLValueStr &= ",@InvSiteLocRef_ListID"
                                End If
                                If dataChildRecord.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", dataChildRecord.InvSiteLocRef_FullName)
                                    tempSQLFieldStr &= ",InvSiteLocRef_FullName"
                                    tempSQLValueStr &= ",@InvSiteLocRef_FullName"
                                End If
                                If dataChildRecord.SerialNumber <> "" Then
                                    ' SerialNumber is kept as text, not parsed.
                                    .Parameters.AddWithValue("@SerialNumber", dataChildRecord.SerialNumber)
                                    tempSQLFieldStr &= ",SerialNumber"
                                    tempSQLValueStr &= ",@SerialNumber"
                                End If
                                If dataChildRecord.LotNumber <> "" Then
                                    ' LotNumber is kept as text, not parsed.
                                    .Parameters.AddWithValue("@LotNumber", dataChildRecord.LotNumber)
                                    tempSQLFieldStr &= ",LotNumber"
                                    tempSQLValueStr &= ",@LotNumber"
                                End If
                                ' ServiceDate is parsed with the current culture, and bad text
                                ' ends this receipt's line inserts.
                                If dataChildRecord.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(dataChildRecord.ServiceDate))
                                    ' ServiceDate is left out when empty.
                                    tempSQLFieldStr &= ",ServiceDate"
                                    tempSQLValueStr &= ",@ServiceDate"
                                End If
                                If dataChildRecord.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code ListID is written only when
                                    ' present.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", dataChildRecord.SalesTaxCodeRef_ListID)
                                    tempSQLFieldStr &= ",SalesTaxCodeRef_ListID"
                                    tempSQLValueStr &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If dataChildRecord.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", dataChildRecord.SalesTaxCodeRef_FullName)
                                    tempSQLFieldStr &= ",SalesTaxCodeRef_FullName"
                                    tempSQLValueStr &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If dataChildRecord.Other1 <> "" Then
                                    ' Other1 is bound as text when present.
                                    .Parameters.AddWithValue("@Other1", dataChildRecord.Other1)
                                    tempSQLFieldStr &= ",Other1"
                                    tempSQLValueStr &= ",@Other1"
                                End If
                                If dataChildRecord.Other2 <> "" Then
                                    ' Other2 is bound as text when present.
                                    .Parameters.AddWithValue("@Other2", dataChildRecord.Other2)
                                    tempSQLFieldStr &= ",Other2"
                                    tempSQLValueStr &= ",@Other2"
                                End If
                                ' Card fields on a line are written only when non-empty, with
                                ' their columns otherwise left out.
                                If dataChildRecord.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", dataChildRecord.CCTII_CreditCardNumber)
                                    tempSQLFieldStr &= ",CCTII_CreditCardNumber"
                                    tempSQLValueStr &= ",@CCTII_CreditCardNumber"
                                End If
                                ' Integer.Parse throws past the Int32 range or on non-digit text,
                                ' which ends this receipt's line inserts.
                                If dataChildRecord.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dataChildRecord.CCTII_ExpirationMonth))
                                    tempSQLFieldStr &= ",CCTII_ExpirationMonth"
                                    tempSQLValueStr &= ",@CCTII_ExpirationMonth"
                                End If
                                If dataChildRecord.CCTII_ExpirationYear <> "" Then
                                    ' The expiration year is parsed to Int32 under the same rules
                                    ' as the month.
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dataChildRecord.CCTII_ExpirationYear))
                                    tempSQLFieldStr &= ",CCTII_ExpirationYear"
                                    tempSQLValueStr &= ",@CCTII_ExpirationYear"
                                End If
                                If dataChildRecord.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", dataChildRecord.CCTII_NameOnCard)
                                    tempSQLFieldStr &= ",CCTII_NameOnCard"
                                    tempSQLValueStr &= ",@CCTII_NameOnCard"
                                End If
                                If dataChildRecord.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", dataChildRecord.CCTII_CreditCardAddress)
                                    tempSQLFieldStr &= ",CCTII_CreditCardAddress"
                                    tempSQLValueStr &= ",@CCTII_CreditCardAddress"
                                End If
                                If dataChildRecord.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dataChildRecord.CCTII_CreditCardPostalCode)
                                    tempSQLFieldStr &= ",CCTII_CreditCardPostalCode"
                                    tempSQLValueStr &= ",@CCTII_CreditCardPostalCode"
                                End If
                                If dataChildRecord.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", dataChildRecord.CCTII_CommercialCardCode)
                                    tempSQLFieldStr &= ",CCTII_CommercialCardCode"
                                    tempSQLValueStr &= ",@CCTII_CommercialCardCode"
                                End If
                                If dataChildRecord.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", dataChildRecord.CCTII_TransactionMode)
                                    tempSQLFieldStr &= ",CCTII_TransactionMode"
                                    tempSQLValueStr &= ",@CCTII_TransactionMode"
                                End If
                                If dataChildRecord.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dataChildRecord.CCTII_CreditCardTxnType)
                                    tempSQLFieldStr &= ",CCTII_CreditCardTxnType"
                                    tempSQLValueStr &= ",@CCTII_CreditCardTxnType"
                                End If
                                If dataChildRecord.CCTRI_ResultCode <> "" Then
                                    ' ResultCode is parsed to Int32 when present.
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dataChildRecord.CCTRI_ResultCode))
                                    tempSQLFieldStr &= ",CCTRI_ResultCode"
                                    tempSQLValueStr &= ",@CCTRI_ResultCode"
                                End If
                                If dataChildRecord.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", dataChildRecord.CCTRI_ResultMessage)
                                    tempSQLFieldStr &= ",CCTRI_ResultMessage"
                                    tempSQLValueStr &= ",@CCTRI_ResultMessage"
                                End If
                                If dataChildRecord.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dataChildRecord.CCTRI_CreditCardTransID)
                                    tempSQLFieldStr &= ",CCTRI_CreditCardTransID"
                                    tempSQLValueStr &= ",@CCTRI_CreditCardTransID"
                                End If
                                If dataChildRecord.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dataChildRecord.CCTRI_MerchantAccountNumber)
                                    tempSQLFieldStr &= ",CCTRI_MerchantAccountNumber"
                                    tempSQLValueStr &= ",@CCTRI_MerchantAccountNumber"
                                End If
                                If dataChildRecord.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dataChildRecord.CCTRI_AuthorizationCode)
                                    tempSQLFieldStr &= ",CCTRI_AuthorizationCode"
                                    tempSQLValueStr &= ",@CCTRI_AuthorizationCode"
                                End If
                                If dataChildRecord.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", dataChildRecord.CCTRI_AVSStreet)
                                    tempSQLFieldStr &= ",CCTRI_AVSStreet"
                                    tempSQLValueStr &= ",@CCTRI_AVSStreet"
                                End If
                                If dataChildRecord.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", dataChildRecord.CCTRI_AVSZip)
                                    tempSQLFieldStr &= ",CCTRI_AVSZip"
                                    tempSQLValueStr &= ",@CCTRI_AVSZip"
                                End If
                                If dataChildRecord.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dataChildRecord.CCTRI_CardSecurityCodeMatch)
                                    tempSQLFieldStr &= ",CCTRI_CardSecurityCodeMatch"
                                    tempSQLValueStr &= ",@CCTRI_CardSecurityCodeMatch"
                                End If
                                If dataChildRecord.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", dataChildRecord.CCTRI_ReconBatchID)
                                    tempSQLFieldStr &= ",CCTRI_ReconBatchID"
                                    tempSQLValueStr &= ",@CCTRI_ReconBatchID"
                                End If
                                If dataChildRecord.CCTRI_PaymentGroupingCode <> "" Then
                                    ' PaymentGroupingCode is parsed to Int32 when present.
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dataChildRecord.CCTRI_PaymentGroupingCode))
                                    tempSQLFieldStr &= ",CCTRI_PaymentGroupingCode"
                                    tempSQLValueStr &= ",@CCTRI_PaymentGroupingCode"
                                End If
                                If dataChildRecord.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", dataChildRecord.CCTRI_PaymentStatus)
                                    tempSQLFieldStr &= ",CCTRI_PaymentStatus"
                                    tempSQLValueStr &= ",@CCTRI_PaymentStatus"
                                End If
                                If dataChildRecord.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' TxnAuthorizationTime is parsed into a DateTime when present.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dataChildRecord.CCTRI_TxnAuthorizationTime))
                                    tempSQLFieldStr &= ",CCTRI_TxnAuthorizationTime"
                                    tempSQLValueStr &= ",@CCTRI_TxnAuthorizationTime"
                                End If
                                If dataChildRecord.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' Example: a stamp of "3000000000" exceeds Int32 and throws,
                                    ' ending this receipt's line inserts.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dataChildRecord.CCTRI_TxnAuthorizationStamp))
                                    tempSQLFieldStr &= ",CCTRI_TxnAuthorizationStamp"
                                    tempSQLValueStr &= ",@CCTRI_TxnAuthorizationStamp"
                                End If
                                If dataChildRecord.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", dataChildRecord.CCTRI_ClientTransID)
                                    tempSQLFieldStr &= ",CCTRI_ClientTransID"
                                    tempSQLValueStr &= ",@CCTRI_ClientTransID"
                                End If
                                ' The custom fields are always listed for line rows, with NULL for
                                ' empty values, as on the header insert.
                                If dataChildRecord.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", dataChildRecord.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                End If
                                ' CustomField1 is listed whether a value or NULL was bound.
                                tempSQLFieldStr &= ",CustomField1"
                                tempSQLValueStr &= ",@CustomField1"
                                If dataChildRecord.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", dataChildRecord.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField2"
                                tempSQLValueStr &= ",@CustomField2"
                                If dataChildRecord.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", dataChildRecord.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField3"
                                tempSQLValueStr &= ",@CustomField3"
                                If dataChildRecord.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", dataChildRecord.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField4"
                                tempSQLValueStr &= ",@CustomField4"
                                If dataChildRecord.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", dataChildRecord.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField5"
                                tempSQLValueStr &= ",@CustomField5"
                                If dataChildRecord.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", dataChildRecord.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField6"
                                tempSQLValueStr &= ",@CustomField6"
                                If dataChildRecord.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", dataChildRecord.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                End If
                                ' CustomField7 is always listed.
                                tempSQLFieldStr &= ",CustomField7"
                                tempSQLValueStr &= ",@CustomField7"
                                If dataChildRecord.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", dataChildRecord.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField8"
                                tempSQLValueStr &= ",@CustomField8"
                                If dataChildRecord.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", dataChildRecord.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField9"
                                tempSQLValueStr &= ",@CustomField9"
                                If dataChildRecord.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", dataChildRecord.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField10"
                                tempSQLValueStr &= ",@CustomField10"
                                If dataChildRecord.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", dataChildRecord.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField11"
                                tempSQLValueStr &= ",@CustomField11"
                                If dataChildRecord.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", dataChildRecord.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField12"
                                tempSQLValueStr &= ",@CustomField12"
                                If dataChildRecord.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", dataChildRecord.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField13"
                                tempSQLValueStr &= ",@CustomField13"
                                If dataChildRecord.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", dataChildRecord.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField14"
                                tempSQLValueStr &= ",@CustomField14"
                                If dataChildRecord.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", dataChildRecord.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField15"
                                ' Example: a line with only TxnLineID set has 16 columns,
                                ' TxnLineID plus the fifteen custom fields, or 17 when SeqNum is
                                ' not -1.
                                tempSQLValueStr &= ",@CustomField15"
                                ' The parent keys are written only when set. A line without them
                                ' is inserted without the parent columns.
                                If dataChildRecord.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the line object as given; this
                                    ' method does not derive it from the receipt's TxnID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dataChildRecord.PARENT_IDKEY)
                                    tempSQLFieldStr &= ",PARENT_IDKEY"
                                    tempSQLValueStr &= ",@PARENT_IDKEY"
                                End If
                                If dataChildRecord.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is likewise copied from the line object as
                                    ' given.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", dataChildRecord.GroupPARENT_IDKEY)
                                    tempSQLFieldStr &= ",GroupPARENT_IDKEY"
                                    tempSQLValueStr &= ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number. The column is then left
                                ' out and its default applies. Otherwise the number is sent as its
                                ' decimal text.
                                If Not dataChildRecord.SeqNum = -1 Then
                                    ' A SeqNum of 0 is sent as the text "0"; only -1 counts as
                                    ' absent. Sent as text, the value is converted by the server
                                    ' to the column's type.
                                    .Parameters.AddWithValue("@SeqNum", dataChildRecord.SeqNum.ToString())
                                    tempSQLFieldStr &= ",SeqNum"
                                    tempSQLValueStr &= ",@SeqNum"
                                End If
                                ' Example: a line with TxnLineID and Amount gives "INSERT INTO
                                ' salesreceiptlineret ( TxnLineID,Amount,CustomField1,... ) VALUES
                                ' ( @TxnLineID,@Amount,@CustomField1,... )".
                                MySQLString &= tempSQLFieldStr & " ) VALUES ( " & tempSQLValueStr & " )"
                                ' The connection is attached after the statement text is complete.
                                .Connection = oConnMySQL
                                ' CommandType.Text runs the string as a statement.
                                .CommandType = CommandType.Text
                                ' CommandText receives the finished INSERT.
                                .CommandText = MySQLString
                            End With
                            ' A failure here jumps to the Catch. Lines already inserted for this
                            ' receipt remain in the table.
                            commandMySQL.ExecuteNonQuery()
                            ' A new command is built for every row, and each one is disposed right
                            ' after it runs.
                            commandMySQL.Dispose()
                        Next
                        ' An empty name is raised after each receipt's line rows are done.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure aborts only the current receipt's remaining lines. The loop
                        ' goes on with the next receipt.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dataRecord.TxnID & ". " & MySQLString & " " & ex.Message, gMyName, False)
                        ' Records the line failure under TableNameQB with the exception message.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            'SalesReceiptLineGroupRet
            For Each dataRecord As SalesReceipt In _salesReceiptList
                ' The group pass runs after all direct line rows are written. Groups whose nested
                ' lines are rebuilt here go into the same line table.
                If dataRecord.salesReceiptLineGroupRetList.Count > 0 Then
                    ' This Try covers the receipt's group delete, its group inserts and every
                    ' nested line, so a failure ends all remaining groups of this receipt.
                    Try
                        ' Cancellation is checked once per receipt here as well.
                        If (gCancel) Then
                            ' The cancel event is raised before leaving.
                            RaiseEvent CancelEvent()
                            ' Return ends the method; later receipts get no group rows.
                            Return
                        End If
                        ' The receipt's stored group rows are deleted by TxnID before its current
                        ' groups are inserted, so reruns replace them rather than duplicate them.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", dataRecord.TxnID)
                        ' Announces the group table before this receipt's groups. It is closed
                        ' with an empty name only when every group succeeds.
                        RaiseEvent ChildTableEvent("SalesReceiptLineGroupRet")
                        ' Raised again for each receipt that has groups.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")
                        ' GroupCount restarts for each receipt and counts only group rows, not
                        ' their nested lines.
                        Dim GroupCount As Long = 0
                        ' Groups are handled in list order. Each group row is inserted before its
                        ' own nested lines.
                        For Each dataChildRecord As SalesReceiptLineGroupRet In dataRecord.salesReceiptLineGroupRetList
                            ' Incremented before the event, so the first group reports 1.
                            GroupCount = GroupCount + 1
                            ' Reports the group position within this receipt against the group
                            ' total gathered in the header pass.
                            RaiseEvent ChildRecordEvent(CInt(GroupCount), CInt(LineGroupTotal))
                            ' Reset per group so columns never carry over from the previous group.
                            tempSQLFieldStr = ""
                            ' Reset together with the column list.
                            tempSQLValueStr = ""
                            ' Group rows use the same paired column and value list as the line
                            ' rows. Both lists must be appended together.
                            MySQLString = "INSERT INTO salesreceiptlinegroupret ( "
                            ' A new command for every group row.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                ' Starts each group with no bound parameters.
                                .Parameters.Clear()
                                ' TxnLineID opens the group column list without a comma, so a
                                ' group row needs a TxnLineID for the INSERT to be well formed.
                                If dataChildRecord.TxnLineID <> "" Then
                                    ' The group TxnLineID is bound as text.
                                    .Parameters.AddWithValue("@TxnLineID", dataChildRecord.TxnLineID)
                                    ' TxnLineID is the only group column without a leading comma.
                                    tempSQLFieldStr &= "TxnLineID"
                                    tempSQLValueStr &= "@TxnLineID"
                                End If
                                If dataChildRecord.ItemGroupRef_ListID <> "" Then
                                    ' ItemGroupRef_ListID is written only when present.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", dataChildRecord.ItemGroupRef_ListID)
                                    tempSQLFieldStr &= ",ItemGroupRef_ListID"
                                    tempSQLValueStr &= ",@ItemGroupRef_ListID"
                                End If
                                If dataChildRecord.ItemGroupRef_FullName <> "" Then
                                    ' ItemGroupRef_FullName is written only when present.
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", dataChildRecord.ItemGroupRef_FullName)
                                    tempSQLFieldStr &= ",ItemGroupRef_FullName"
                                    tempSQLValueStr &= ",@ItemGroupRef_FullName"
                                End If
                                ' The source field is Desc but the column and parameter are named
                                ' Description.
                                If dataChildRecord.Desc <> "" Then
                                    ' The group description is bound as text when present.
                                    .Parameters.AddWithValue("@Description", dataChildRecord.Desc)
                                    tempSQLFieldStr &= ",Description"
                                    tempSQLValueStr &= ",@Description"
                                End If
                                If dataChildRecord.Quantity <> "" Then
                                    ' The group Quantity is parsed as a decimal, so "2.5" is bound
                                    ' as 2.5.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dataChildRecord.Quantity))
                                    tempSQLFieldStr &= ",Quantity"
                                    tempSQLValueStr &= ",@Quantity"
                                End If
                                If dataChildRecord.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text when present.
                                    .Parameters.AddWithValue("@UnitOfMeasure", dataChildRecord.UnitOfMeasure)
                                    tempSQLFieldStr &= ",UnitOfMeasure"
                                    tempSQLValueStr &= ",@UnitOfMeasure"
                                End If
                                If dataChildRecord.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit-set ListID is written only when present.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", dataChildRecord.OverrideUOMSetRef_ListID)
                                    tempSQLFieldStr &= ",OverrideUOMSetRef_ListID"
                                    tempSQLValueStr &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If dataChildRecord.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", dataChildRecord.OverrideUOMSetRef_FullName)
                                    tempSQLFieldStr &= ",OverrideUOMSetRef_FullName"
                                    tempSQLValueStr &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' IsPrintItemsInGroup must be "True" or "False" text. Any other
                                ' value throws and abandons this receipt's groups.
                                If dataChildRecord.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(dataChildRecord.IsPrintItemsInGroup))
                                    ' The flag is left out when empty, so the column default
                                    ' applies.
                                    tempSQLFieldStr &= ",IsPrintItemsInGroup"
                                    tempSQLValueStr &= ",@IsPrintItemsInGroup"
                                End If
                                ' The group's TotalAmount is parsed as a decimal with the current
                                ' culture.
                                If dataChildRecord.TotalAmount <> "" Then
                                    ' Example: under a culture with "." for decimals, "150.00" is
                                    ' bound as 150.00.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dataChildRecord.TotalAmount))
                                    tempSQLFieldStr &= ",TotalAmount"
                                    tempSQLValueStr &= ",@TotalAmount"
                                End If
                                ' ServiceDate on the group row is parsed with the current culture,
                                ' and bad text abandons this receipt's groups.
                                If dataChildRecord.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(dataChildRecord.ServiceDate))
                                    ' ServiceDate is left out of the group row when empty.
                                    tempSQLFieldStr &= ",ServiceDate"
                                    tempSQLValueStr &= ",@ServiceDate"
                                End If
                                If dataChildRecord.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", dataChildRecord.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                End If
                                ' CustomField1 is listed for every group row.
                                tempSQLFieldStr &= ",CustomField1"
                                tempSQLValueStr &= ",@CustomField1"
                                If dataChildRecord.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", dataChildRecord.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField2"
                                tempSQLValueStr &= ",@CustomField2"
                                If dataChildRecord.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", dataChildRecord.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField3"
                                tempSQLValueStr &= ",@CustomField3"
                                If dataChildRecord.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", dataChildRecord.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField4"
                                tempSQLValueStr &= ",@CustomField4"
                                If dataChildRecord.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", dataChildRecord.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField5"
                                tempSQLValueStr &= ",@CustomField5"
                                If dataChildRecord.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", dataChildRecord.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField6"
                                tempSQLValueStr &= ",@CustomField6"
                                If dataChildRecord.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", dataChildRecord.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField7"
                                ' CustomField7 is always listed for group rows.
                                tempSQLValueStr &= ",@CustomField7"
                                If dataChildRecord.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", dataChildRecord.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField8"
                                tempSQLValueStr &= ",@CustomField8"
                                If dataChildRecord.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", dataChildRecord.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField9"
                                tempSQLValueStr &= ",@CustomField9"
                                If dataChildRecord.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", dataChildRecord.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField10"
                                tempSQLValueStr &= ",@CustomField10"
                                If dataChildRecord.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", dataChildRecord.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField11"
                                tempSQLValueStr &= ",@CustomField11"
                                If dataChildRecord.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", dataChildRecord.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField12"
                                tempSQLValueStr &= ",@CustomField12"
                                If dataChildRecord.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", dataChildRecord.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField13"
                                tempSQLValueStr &= ",@CustomField13"
                                If dataChildRecord.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", dataChildRecord.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField14"
                                tempSQLValueStr &= ",@CustomField14"
                                If dataChildRecord.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", dataChildRecord.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                End If
                                tempSQLFieldStr &= ",CustomField15"
                                ' Example: a group with TxnLineID and ItemGroupRef_ListID has 17
                                ' columns so far: those two plus the fifteen custom fields.
                                tempSQLValueStr &= ",@CustomField15"
                                If dataChildRecord.PARENT_IDKEY <> "" Then
                                    ' The group's PARENT_IDKEY is copied from the group object as
                                    ' given.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dataChildRecord.PARENT_IDKEY)
                                    tempSQLFieldStr &= ",PARENT_IDKEY"
                                    tempSQLValueStr &= ",@PARENT_IDKEY"
                                End If
                                If dataChildRecord.GroupPARENT_IDKEY <> "" Then
                                    ' The group's GroupPARENT_IDKEY is copied from the group
                                    ' object as given.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", dataChildRecord.GroupPARENT_IDKEY)
                                    tempSQLFieldStr &= ",GroupPARENT_IDKEY"
                                    tempSQLValueStr &= ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is left
                                ' out of the group row.
                                If Not dataChildRecord.SeqNum = -1 Then
                                    ' A SeqNum of 0 is sent as "0"; only -1 is treated as absent.
                                    .Parameters.AddWithValue("@SeqNum", dataChildRecord.SeqNum.ToString())
                                    tempSQLFieldStr &= ",SeqNum"
                                    tempSQLValueStr &= ",@SeqNum"
                                End If
                                ' The group INSERT is assembled from the two lists in one step.
                                MySQLString &= tempSQLFieldStr & " ) VALUES ( " & tempSQLValueStr & " )"
                                ' The connection is attached after the text is complete.
                                .Connection = oConnMySQL
                                ' CommandType.Text runs the string as a statement.
                                .CommandType = CommandType.Text
                                ' CommandText receives the finished group INSERT.
                                .CommandText = MySQLString
                            End With
                            ' A failure here skips the group's nested lines and all later groups
                            ' of this receipt.
                            commandMySQL.ExecuteNonQuery()
                            ' Disposed before the nested lines build their own commands.
                            commandMySQL.Dispose()
                            ' The group row is inserted first. Then the line rows stored under
                            ' this group's TxnLineID are cleared, and the group's own lines are
                            ' rebuilt from its list.
                            DeleteChildGroupRecordFromDB("salesreceiptlineret", dataChildRecord.TxnLineID)
                            ' Lines nested in a group go into the same salesreceiptlineret table
                            ' as the receipt's direct lines. They raise no progress events of
                            ' their own.
                            For Each LineDataChildRecord As SalesReceiptLineRet In dataChildRecord.salesReceiptLineRetList
                                ' Reset per nested line.
                                tempSQLFieldStr = ""
                                ' Reset together with the column list.
                                tempSQLValueStr = ""
                                ' The nested line uses the same column layout as a direct line
                                ' row, kept in step with the direct-line insert.
                                MySQLString = "INSERT INTO salesreceiptlineret ( "
                                ' A new command for each nested line.
                                commandMySQL = New MySqlCommand()
                                With commandMySQL
                                    ' Starts each nested line with no bound parameters.
                                    .Parameters.Clear()
                                    ' TxnLineID opens this column list without a comma, so each
                                    ' nested line needs a TxnLineID for the INSERT to be well
                                    ' formed.
                                    If LineDataChildRecord.TxnLineID <> "" Then
                                        ' The nested line's TxnLineID is bound as text.
                                        .Parameters.AddWithValue("@TxnLineID", LineDataChildRecord.TxnLineID)
                                        ' TxnLineID is the only nested-line column without a
                                        ' leading comma.
                                        tempSQLFieldStr &= "TxnLineID"
                                        tempSQLValueStr &= "@TxnLineID"
                                    End If
                                    If LineDataChildRecord.ItemRef_ListID <> "" Then
                                        ' ItemRef_ListID is written only when present.
                                        .Parameters.AddWithValue("@ItemRef_ListID", LineDataChildRecord.ItemRef_ListID)
                                        tempSQLFieldStr &= ",ItemRef_ListID"
                                        tempSQLValueStr &= ",@ItemRef_ListID"
                                    End If
                                    If LineDataChildRecord.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", LineDataChildRecord.ItemRef_FullName)
                                        tempSQLFieldStr &= ",ItemRef_FullName"
                                        tempSQLValueStr &= ",@ItemRef_FullName"
                                    End If
                                    If LineDataChildRecord.Desc <> "" Then
                                        ' The source field is Desc while the column is
                                        ' Description, as in the direct line insert.
                                        .Parameters.AddWithValue("@Description", LineDataChildRecord.Desc)
                                        tempSQLFieldStr &= ",Description"
                                        tempSQLValueStr &= ",@Description"
                                    End If
                                    If LineDataChildRecord.Quantity <> "" Then
                                        ' Quantity is parsed as a decimal when present.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(LineDataChildRecord.Quantity))
                                        tempSQLFieldStr &= ",Quantity"
                                        tempSQLValueStr &= ",@Quantity"
                                    End If
                                    If LineDataChildRecord.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", LineDataChildRecord.UnitOfMeasure)
                                        tempSQLFieldStr &= ",UnitOfMeasure"
                                        tempSQLValueStr &= ",@UnitOfMeasure"
                                    End If
                                    If LineDataChildRecord.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", LineDataChildRecord.OverrideUOMSetRef_ListID)
                                        tempSQLFieldStr &= ",OverrideUOMSetRef_ListID"
                                        tempSQLValueStr &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If LineDataChildRecord.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", LineDataChildRecord.OverrideUOMSetRef_FullName)
                                        tempSQLFieldStr &= ",OverrideUOMSetRef_FullName"
                                        tempSQLValueStr &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If LineDataChildRecord.Rate <> "" Then
                                        ' Rate is parsed as a decimal when present.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(LineDataChildRecord.Rate))
                                        tempSQLFieldStr &= ",Rate"
                                        tempSQLValueStr &= ",@Rate"
                                    End If
                                    If LineDataChildRecord.RatePercent <> "" Then
                                        ' RatePercent is stored as written, so "10" is bound as
                                        ' 10.
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(LineDataChildRecord.RatePercent))
                                        tempSQLFieldStr &= ",RatePercent"
                                        tempSQLValueStr &= ",@RatePercent"
                                    End If
                                    If LineDataChildRecord.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", LineDataChildRecord.ClassRef_ListID)
                                        tempSQLFieldStr &= ",ClassRef_ListID"
                                        tempSQLValueStr &= ",@ClassRef_ListID"
                                    End If
                                    If LineDataChildRecord.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", LineDataChildRecord.ClassRef_FullName)
                                        tempSQLFieldStr &= ",ClassRef_FullName"
                                        tempSQLValueStr &= ",@ClassRef_FullName"
                                    End If
                                    If LineDataChildRecord.Amount <> "" Then
                                        ' Amount is parsed as a decimal. Bad text throws and ends
                                        ' this receipt's groups.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(LineDataChildRecord.Amount))
                                        tempSQLFieldStr &= ",Amount"
                                        tempSQLValueStr &= ",@Amount"
                                    End If
                                    If LineDataChildRecord.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(LineDataChildRecord.TaxAmount))
                                        tempSQLFieldStr &= ",TaxAmount"
                                        tempSQLValueStr &= ",@TaxAmount"
                                    End If
                                    If LineDataChildRecord.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", LineDataChildRecord.InvSiteRef_ListID)
                                        tempSQLFieldStr &= ",InvSiteRef_ListID"
                                        tempSQLValueStr &= ",@InvSiteRef_ListID"
                                    End If
                                    If LineDataChildRecord.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", LineDataChildRecord.InvSiteRef_FullName)
                                        tempSQLFieldStr &= ",InvSiteRef_FullName"
                                        tempSQLValueStr &= ",@InvSiteRef_FullName"
                                    End If
                                    If LineDataChildRecord.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", LineDataChildRecord.InvSiteLocRef_ListID)
                                        tempSQLFieldStr &= ",InvSiteLocRef_ListID"
                                        tempSQLValueStr &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If LineDataChildRecord.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", LineDataChildRecord.InvSiteLocRef_FullName)
                                        tempSQLFieldStr &= ",InvSiteLocRef_FullName"
                                        tempSQLValueStr &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If LineDataChildRecord.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", LineDataChildRecord.SerialNumber)
                                        tempSQLFieldStr &= ",SerialNumber"
                                        tempSQLValueStr &= ",@SerialNumber"
                                    End If
                                    If LineDataChildRecord.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", LineDataChildRecord.LotNumber)
                                        tempSQLFieldStr &= ",LotNumber"
                                        tempSQLValueStr &= ",@LotNumber"
                                    End If
                                    If LineDataChildRecord.ServiceDate <> "" Then
                                        ' ServiceDate is parsed into a DateTime when present.
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(LineDataChildRecord.ServiceDate))
                                        tempSQLFieldStr &= ",ServiceDate"
                                        tempSQLValueStr &= ",@ServiceDate"
                                    End If
                                    If LineDataChildRecord.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", LineDataChildRecord.SalesTaxCodeRef_ListID)
                                        tempSQLFieldStr &= ",SalesTaxCodeRef_ListID"
                                        tempSQLValueStr &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If LineDataChildRecord.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", LineDataChildRecord.SalesTaxCodeRef_FullName)
                                        tempSQLFieldStr &= ",SalesTaxCodeRef_FullName"
                                        tempSQLValueStr &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If LineDataChildRecord.Other1 <> "" Then
                                        ' Other1 is bound as text when present.
                                        .Parameters.AddWithValue("@Other1", LineDataChildRecord.Other1)
                                        tempSQLFieldStr &= ",Other1"
                                        tempSQLValueStr &= ",@Other1"
                                    End If
                                    If LineDataChildRecord.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", LineDataChildRecord.Other2)
                                        tempSQLFieldStr &= ",Other2"
                                        tempSQLValueStr &= ",@Other2"
                                    End If
                                    If LineDataChildRecord.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", LineDataChildRecord.CCTII_CreditCardNumber)
                                        tempSQLFieldStr &= ",CCTII_CreditCardNumber"
                                        tempSQLValueStr &= ",@CCTII_CreditCardNumber"
                                    End If
                                    If LineDataChildRecord.CCTII_ExpirationMonth <> "" Then
                                        ' The expiration month is parsed to Int32; "07" is bound
                                        ' as 7.
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(LineDataChildRecord.CCTII_ExpirationMonth))
                                        tempSQLFieldStr &= ",CCTII_ExpirationMonth"
                                        tempSQLValueStr &= ",@CCTII_ExpirationMonth"
                                    End If
                                    If LineDataChildRecord.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(LineDataChildRecord.CCTII_ExpirationYear))
                                        tempSQLFieldStr &= ",CCTII_ExpirationYear"
                                        tempSQLValueStr &= ",@CCTII_ExpirationYear"
                                    End If
                                    If LineDataChildRecord.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", LineDataChildRecord.CCTII_NameOnCard)
                                        tempSQLFieldStr &= ",CCTII_NameOnCard"
                                        tempSQLValueStr &= ",@CCTII_NameOnCard"
                                    End If
                                    If LineDataChildRecord.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", LineDataChildRecord.CCTII_CreditCardAddress)
                                        tempSQLFieldStr &= ",CCTII_CreditCardAddress"
                                        tempSQLValueStr &= ",@CCTII_CreditCardAddress"
                                    End If
                                    If LineDataChildRecord.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", LineDataChildRecord.CCTII_CreditCardPostalCode)
                                        tempSQLFieldStr &= ",CCTII_CreditCardPostalCode"
                                        tempSQLValueStr &= ",@CCTII_CreditCardPostalCode"
                                    End If
                                    If LineDataChildRecord.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", LineDataChildRecord.CCTII_CommercialCardCode)
                                        tempSQLFieldStr &= ",CCTII_CommercialCardCode"
                                        tempSQLValueStr &= ",@CCTII_CommercialCardCode"
                                    End If
                                    If LineDataChildRecord.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", LineDataChildRecord.CCTII_TransactionMode)
                                        tempSQLFieldStr &= ",CCTII_TransactionMode"
                                        tempSQLValueStr &= ",@CCTII_TransactionMode"
                                    End If
                                    If LineDataChildRecord.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", LineDataChildRecord.CCTII_CreditCardTxnType)
                                        tempSQLFieldStr &= ",CCTII_CreditCardTxnType"
                                        tempSQLValueStr &= ",@CCTII_CreditCardTxnType"
                                    End If
                                    If LineDataChildRecord.CCTRI_ResultCode <> "" Then
                                        ' ResultCode is parsed to Int32 when present.
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(LineDataChildRecord.CCTRI_ResultCode))
                                        tempSQLFieldStr &= ",CCTRI_ResultCode"
                                        tempSQLValueStr &= ",@CCTRI_ResultCode"
                                    End If
                                    If LineDataChildRecord.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", LineDataChildRecord.CCTRI_ResultMessage)
                                        tempSQLFieldStr &= ",CCTRI_ResultMessage"
                                        tempSQLValueStr &= ",@CCTRI_ResultMessage"
                                    End If
                                    If LineDataChildRecord.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", LineDataChildRecord.CCTRI_CreditCardTransID)
                                        tempSQLFieldStr &= ",CCTRI_CreditCardTransID"
                                        tempSQLValueStr &= ",@CCTRI_CreditCardTransID"
                                    End If
                                    If LineDataChildRecord.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", LineDataChildRecord.CCTRI_MerchantAccountNumber)
                                        tempSQLFieldStr &= ",CCTRI_MerchantAccountNumber"
                                        tempSQLValueStr &= ",@CCTRI_MerchantAccountNumber"
                                    End If
                                    If LineDataChildRecord.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", LineDataChildRecord.CCTRI_AuthorizationCode)
                                        tempSQLFieldStr &= ",CCTRI_AuthorizationCode"
                                        tempSQLValueStr &= ",@CCTRI_AuthorizationCode"
                                    End If
                                    If LineDataChildRecord.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", LineDataChildRecord.CCTRI_AVSStreet)
                                        tempSQLFieldStr &= ",CCTRI_AVSStreet"
                                        tempSQLValueStr &= ",@CCTRI_AVSStreet"
                                    End If
                                    If LineDataChildRecord.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", LineDataChildRecord.CCTRI_AVSZip)
                                        tempSQLFieldStr &= ",CCTRI_AVSZip"
                                        tempSQLValueStr &= ",@CCTRI_AVSZip"
                                    End If
                                    If LineDataChildRecord.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", LineDataChildRecord.CCTRI_CardSecurityCodeMatch)
                                        tempSQLFieldStr &= ",CCTRI_CardSecurityCodeMatch"
                                        tempSQLValueStr &= ",@CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If LineDataChildRecord.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", LineDataChildRecord.CCTRI_ReconBatchID)
                                        tempSQLFieldStr &= ",CCTRI_ReconBatchID"
                                        tempSQLValueStr &= ",@CCTRI_ReconBatchID"
                                    End If
                                    If LineDataChildRecord.CCTRI_PaymentGroupingCode <> "" Then
                                        ' PaymentGroupingCode is parsed to Int32 when present.
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(LineDataChildRecord.CCTRI_PaymentGroupingCode))
                                        tempSQLFieldStr &= ",CCTRI_PaymentGroupingCode"
                                        tempSQLValueStr &= ",@CCTRI_PaymentGroupingCode"
                                    End If
                                    If LineDataChildRecord.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", LineDataChildRecord.CCTRI_PaymentStatus)
                                        tempSQLFieldStr &= ",CCTRI_PaymentStatus"
                                        tempSQLValueStr &= ",@CCTRI_PaymentStatus"
                                    End If
                                    If LineDataChildRecord.CCTRI_TxnAuthorizationTime <> "" Then
                                        ' TxnAuthorizationTime is parsed into a DateTime when
                                        ' present.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(LineDataChildRecord.CCTRI_TxnAuthorizationTime))
                                        tempSQLFieldStr &= ",CCTRI_TxnAuthorizationTime"
                                        tempSQLValueStr &= ",@CCTRI_TxnAuthorizationTime"
                                    End If
                                    If LineDataChildRecord.CCTRI_TxnAuthorizationStamp <> "" Then
                                        ' The authorization stamp is parsed to Int32, so values
                                        ' above 2147483647 throw.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(LineDataChildRecord.CCTRI_TxnAuthorizationStamp))
                                        tempSQLFieldStr &= ",CCTRI_TxnAuthorizationStamp"
                                        tempSQLValueStr &= ",@CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If LineDataChildRecord.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", LineDataChildRecord.CCTRI_ClientTransID)
                                        tempSQLFieldStr &= ",CCTRI_ClientTransID"
                                        tempSQLValueStr &= ",@CCTRI_ClientTransID"
                                    End If
                                    If LineDataChildRecord.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", LineDataChildRecord.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", System.Convert.DBNull)
                                    End If
                                    ' CustomField1 is listed for every nested line.
                                    tempSQLFieldStr &= ",CustomField1"
                                    tempSQLValueStr &= ",@CustomField1"
                                    If LineDataChildRecord.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", LineDataChildRecord.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField2"
                                    tempSQLValueStr &= ",@CustomField2"
                                    If LineDataChildRecord.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", LineDataChildRecord.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField3"
                                    tempSQLValueStr &= ",@CustomField3"
                                    If LineDataChildRecord.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", LineDataChildRecord.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField4"
                                    tempSQLValueStr &= ",@CustomField4"
                                    If LineDataChildRecord.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", LineDataChildRecord.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField5"
                                    tempSQLValueStr &= ",@CustomField5"
                                    If LineDataChildRecord.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", LineDataChildRecord.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField6"
                                    tempSQLValueStr &= ",@CustomField6"
                                    If LineDataChildRecord.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", LineDataChildRecord.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField7"
                                    tempSQLValueStr &= ",@CustomField7"
                                    If LineDataChildRecord.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", LineDataChildRecord.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField8"
                                    tempSQLValueStr &= ",@CustomField8"
                                    If LineDataChildRecord.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", LineDataChildRecord.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField9"
                                    tempSQLValueStr &= ",@CustomField9"
                                    If LineDataChildRecord.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", LineDataChildRecord.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField10"
                                    tempSQLValueStr &= ",@CustomField10"
                                    If LineDataChildRecord.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", LineDataChildRecord.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField11"
                                    tempSQLValueStr &= ",@CustomField11"
                                    If LineDataChildRecord.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", LineDataChildRecord.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField12"
                                    tempSQLValueStr &= ",@CustomField12"
                                    If LineDataChildRecord.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", LineDataChildRecord.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField13"
                                    tempSQLValueStr &= ",@CustomField13"
                                    If LineDataChildRecord.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", LineDataChildRecord.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField14"
                                    tempSQLValueStr &= ",@CustomField14"
                                    If LineDataChildRecord.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", LineDataChildRecord.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", System.Convert.DBNull)
                                    End If
                                    tempSQLFieldStr &= ",CustomField15"
                                    ' All fifteen custom columns are now listed for the nested
                                    ' line, with NULL for empty values.
                                    tempSQLValueStr &= ",@CustomField15"
                                    If LineDataChildRecord.PARENT_IDKEY <> "" Then
                                        ' The nested line's PARENT_IDKEY is copied from the line
                                        ' object, not from the group or the receipt.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", LineDataChildRecord.PARENT_IDKEY)
                                        tempSQLFieldStr &= ",PARENT_IDKEY"
                                        tempSQLValueStr &= ",@PARENT_IDKEY"
                                    End If
                                    If LineDataChildRecord.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is copied from the nested line object
                                        ' as given.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", LineDataChildRecord.GroupPARENT_IDKEY)
                                        tempSQLFieldStr &= ",GroupPARENT_IDKEY"
                                        tempSQLValueStr &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 means no sequence number, and the column is
                                    ' left out of the nested line row.
                                    If Not LineDataChildRecord.SeqNum = -1 Then
                                        ' A SeqNum of 0 is sent as "0"; only -1 is treated as
                                        ' absent.
                                        .Parameters.AddWithValue("@SeqNum", LineDataChildRecord.SeqNum.ToString())
                                        tempSQLFieldStr &= ",SeqNum"
                                        tempSQLValueStr &= ",@SeqNum"
                                    End If
                                    ' The nested-line INSERT has the same shape as a direct line
                                    ' insert.
                                    MySQLString &= tempSQLFieldStr & " ) VALUES ( " & tempSQLValueStr & " )"
                                    ' The connection is attached after the text is complete.
                                    .Connection = oConnMySQL
                                    ' CommandType.Text runs the string as a statement.
                                    .CommandType = CommandType.Text
                                    ' CommandText receives the finished nested-line INSERT.
                                    .CommandText = MySQLString
                                End With
                                ' A failure here leaves the group row and the earlier nested lines
                                ' in place, and ends this receipt's groups.
                                commandMySQL.ExecuteNonQuery()
                                ' Disposed before the next nested line builds its own command.
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' An empty name is raised after each receipt's group rows are done.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure anywhere in this receipt's groups or their nested lines
                        ' abandons the rest of that receipt's groups. The loop goes on with the
                        ' next receipt.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & dataRecord.TxnID & ". " & MySQLString & " " & ex.Message, gMyName, False)
                        ' Records the group failure under TableNameQB with the exception message.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub

#End Region

#End Region

#End Region
End Class
