Option Explicit On

Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient
Imports SDKDB10.CD
Imports MySql.Data.MySqlClient

Partial Public Class SalesOrders

#Region "Populate methods"
    ''' <summary>
    ''' Writes each order in the list to MySQL in two stages. First, every order row is updated or
    ''' inserted in salesorder. Then, only when gSupportSubTablesPopulate is set, three separate
    ''' passes over the same list replace the linked transactions, order lines and line groups.
    ''' Because the passes are separate, a cancel or error can leave the header written for all
    ''' orders but the child tables for only some of them.
    ''' </summary>
    Private Sub MySQLServerPopulate(_salesOrderList As List(Of SalesOrder))
        ' Sqlcmd holds only the existence-check SELECT. SqlString holds whichever statement is
        ' being built at the moment, for the header table or for any child table. SqlString is
        ' shared by all four loops and reset at the start of each statement, so the text a catch
        ' block logs is the most recently built statement, complete or partial.
        Dim Sqlcmd As String = ""
        ' SqlString is appended to piece by piece, so at any moment it holds the statement up to
        ' the last field handled. The catch blocks rely on this when they write it to the log.
        Dim SqlString As String = ""
        ' SqlParams collects the comma-separated column names for an INSERT. It is reset before
        ' every INSERT in every pass, so no column from a previous order or row carries over into
        ' the next statement.
        Dim SqlParams As String = ""
        ' sParams is the placeholder list for the VALUES clause. Each placeholder is also the name
        ' given to AddWithValue, so a field's column name, its placeholder and its parameter must
        ' all be added in the same If block, or the statement refers to a parameter that was never
        ' bound.
        Dim sParams As String = ""
        ' The count is stored as Object because ExecuteScalar returns Object. It is assigned only
        ' by the existence check, and the comparison below decides between UPDATE and INSERT.
        Dim RecordCount As Object = 0
        ' gRowsLineAdded is the position of the current row within one order. It is reset to zero
        ' per order in both the linked transaction pass and the line pass, and narrowed with CInt
        ' only when it is raised in ChildRecordEvent.
        Dim gRowsLineAdded As Long = 0
        ' gRowsLineGroupAdded plays the same role for group rows in the third pass. Nested lines
        ' inside a group never change it.
        Dim gRowsLineGroupAdded As Long = 0
        ' childRowsAdded sums linked transactions over the header loop. That loop finishes before
        ' any child pass starts, so this total is fixed when it is raised. Example: two orders
        ' with 3 and 4 linked transactions, both headers written, give 7, and every
        ' linked-transaction event in the pass reports 7.
        Dim childRowsAdded As Long = 0
        ' childRowsLineAdded is the matching total of plain order lines. It is the second argument
        ' of each ChildRecordEvent in the line pass.
        Dim childRowsLineAdded As Long = 0
        ' childRowsLineGroupAdded totals group rows only. Lines nested inside groups are not
        ' included, so it is not the number of rows written to salesorderlineret by the third
        ' pass.
        Dim childRowsLineGroupAdded As Long = 0

        ' Each order gets its own Try, so an exception in one order is handed to the catch and the
        ' loop goes on with the next order rather than ending the method. The existence check, the
        ' statement build and the write for one order all finish before the next order is touched.
        For Each oSalesOrder In _salesOrderList
            Try
                ' Cancel is checked once per order, before it is written. Rows already written for
                ' earlier orders stay in the database, and the child passes are skipped entirely.
                If gCancel Then
                    ' CancelEvent is raised before any status or record event for this order. No
                    ' other event follows it, because the method returns straight after.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' SqlString is cleared before the existence check. If the SELECT itself throws,
                ' the catch logs an empty statement instead of text left over from the previous
                ' order.
                SqlString = ""
                ' The status is raised once per order, before any database call for that order, so
                ' a handler sees it even for orders that then fail.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")
                ' The existence count is queried only when one of these settings holds. When none
                ' holds, no SELECT is run and RecordCount keeps the value it already has.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' TxnID is passed as a parameter, so its text never becomes part of the SQL.
                    Sqlcmd = "SELECT COUNT(*) FROM salesorder WHERE TxnID = @TxnID"
                    ' A new command is created for each order on the shared open connection
                    ' oConnMySQL, which must already be open.
                    commandMySQL = New MySqlCommand(Sqlcmd, oConnMySQL)
                    ' AddWithValue takes the parameter's type from the value. TxnID is a String,
                    ' so it is sent as text and the server compares it with the column, not as
                    ' part of the query text.
                    commandMySQL.Parameters.AddWithValue("@TxnID", oSalesOrder.TxnID)
                    ' ExecuteScalar returns the first column of the first row. COUNT(*) always
                    ' yields exactly one row, so the result is a number, 0 when no row matches. It
                    ' is kept in RecordCount without conversion, and the later comparison with 0
                    ' is late-bound on that Object.
                    RecordCount = commandMySQL.ExecuteScalar
                    ' Disposing the command does not close oConnMySQL. The connection stays open
                    ' for the statements that follow for this order and for the later orders.
                    commandMySQL.Dispose()
                End If

                ' A count of one or more means a row with this TxnID exists, so it is updated in
                ' place. Otherwise a new row is inserted.
                If RecordCount > 0 Then
                    ' Only the first assignment, TimeCreated, is appended without a leading comma,
                    ' and every later assignment begins with one, so it has to stay first. When
                    ' TimeCreated is empty, the leading comma after "Set" is removed before the
                    ' WHERE is appended.
                    SqlString = "UPDATE salesorder Set "
                    ' Each order gets a fresh command, so no parameter carries over from the
                    ' previous order. Each @Name is added at most once per command, because every
                    ' field has exactly one If block that binds it.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If oSalesOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text using the current culture. Text
                            ' it cannot read throws, and the catch below skips the whole order.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oSalesOrder.TimeCreated))
                            SqlString &= "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified is written only when present. An empty value leaves the
                        ' stored modification time unchanged rather than clearing it.
                        If oSalesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oSalesOrder.TimeModified))
                            SqlString &= ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is stored as text exactly as received. It is only written
                        ' when it is non-empty.
                        If oSalesOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oSalesOrder.EditSequence)
                            SqlString &= ",EditSequence=@EditSequence"
                        End If
                        ' TxnNumber is bound as an Int32, so the column receives a number.
                        ' Int32.Parse accepts leading and trailing spaces and a leading sign, but
                        ' not a decimal point or thousands separator.
                        If oSalesOrder.TxnNumber <> "" Then
                            ' Int32.Parse throws on text that is not a whole number or that falls
                            ' outside the Int32 range. The order is then skipped by the catch
                            ' below.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oSalesOrder.TxnNumber))
                            SqlString &= ",TxnNumber=@TxnNumber"
                        End If
                        ' Fields written in this form are always part of the UPDATE. An empty
                        ' source value sets the stored column to NULL rather than leaving it as it
                        ' was.
                        If oSalesOrder.CustomerRef_ListID <> "" Then
                            ' References are written as a ListID and FullName pair, and each half
                            ' is set or nulled on its own. Example: an order with a customer
                            ' ListID but an empty FullName stores the ListID and NULL in the
                            ' FullName column.
                            .Parameters.AddWithValue("@CustomerRef_ListID", oSalesOrder.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is the same object as DBNull.Value, which ADO.NET
                            ' providers send as SQL NULL. This is how the always-assigned fields
                            ' clear a column.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' The assignment is appended after the If/Else, so it is in the statement
                        ' for every order, and the parameter added in either branch is always used
                        ' by the SQL text.
                        SqlString &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        If oSalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oSalesOrder.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        ' The class, template, terms, ship method, item sales tax and customer
                        ' message references all follow the same always-assigned pair pattern.
                        ' Clearing such a reference at the source therefore clears both of its
                        ' columns in the stored row.
                        If oSalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oSalesOrder.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        SqlString &= ",ClassRef_ListID=@ClassRef_ListID"
                        If oSalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oSalesOrder.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",ClassRef_FullName=@ClassRef_FullName"
                        If oSalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oSalesOrder.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        SqlString &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        If oSalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oSalesOrder.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' Fields written in this form are only part of the UPDATE when the source
                        ' value is non-empty. An empty value leaves whatever is already stored in
                        ' that column.
                        If oSalesOrder.TxnDate <> "" Then
                            ' Dates are parsed to DateTime before binding, so the server receives
                            ' a date value, not text. When the source text holds only a date,
                            ' Convert.ToDateTime sets the time part to midnight.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oSalesOrder.TxnDate))
                            SqlString &= ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is always assigned. An empty RefNumber becomes NULL, not an
                        ' empty string, so a query looking for orders without a reference number
                        ' has to test for NULL.
                        If oSalesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oSalesOrder.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        SqlString &= ",RefNumber=@RefNumber"
                        ' The five bill address lines, city, state, postal code, country and note
                        ' are each always assigned. Example: a stored address with three lines
                        ' that now arrives with two sets Addr3 to NULL, so a shorter address does
                        ' not keep a stale trailing line.
                        If oSalesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oSalesOrder.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        If oSalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oSalesOrder.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        If oSalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oSalesOrder.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        If oSalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oSalesOrder.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        If oSalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oSalesOrder.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        If oSalesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oSalesOrder.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_City=@BillAddress_City"
                        If oSalesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oSalesOrder.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_State=@BillAddress_State"
                        If oSalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oSalesOrder.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If oSalesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oSalesOrder.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Country=@BillAddress_Country"
                        If oSalesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oSalesOrder.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        SqlString &= ",BillAddress_Note=@BillAddress_Note"
                        ' The ship address block mirrors the bill address block column for column,
                        ' with the same rule that an empty value is stored as NULL.
                        If oSalesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oSalesOrder.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If oSalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oSalesOrder.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If oSalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oSalesOrder.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If oSalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oSalesOrder.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If oSalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oSalesOrder.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If oSalesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oSalesOrder.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_City=@ShipAddress_City"
                        If oSalesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oSalesOrder.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_State=@ShipAddress_State"
                        If oSalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oSalesOrder.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If oSalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oSalesOrder.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Country=@ShipAddress_Country"
                        If oSalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oSalesOrder.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        SqlString &= ",ShipAddress_Note=@ShipAddress_Note"
                        ' PONumber is always assigned. An order whose purchase order number is
                        ' removed at the source has NULL stored for it after this update.
                        If oSalesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oSalesOrder.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        SqlString &= ",PONumber=@PONumber"
                        If oSalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oSalesOrder.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        SqlString &= ",TermsRef_ListID=@TermsRef_ListID"
                        If oSalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oSalesOrder.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",TermsRef_FullName=@TermsRef_FullName"
                        ' DueDate, like TxnDate and ShipDate, is conditional. Once a due date is
                        ' stored, this update cannot clear it, because an empty value drops the
                        ' assignment instead of writing NULL.
                        If oSalesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oSalesOrder.DueDate))
                            SqlString &= ",DueDate=@DueDate"
                        End If
                        ' Unlike the customer and class references, the sales rep pair is written
                        ' only when present. An empty ListID or FullName keeps whatever sales rep
                        ' value is already stored.
                        If oSalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oSalesOrder.SalesRepRef_ListID)
                            SqlString &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If oSalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oSalesOrder.SalesRepRef_FullName)
                            SqlString &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        ' FOB is always assigned and becomes NULL when empty.
                        If oSalesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oSalesOrder.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        SqlString &= ",FOB=@FOB"
                        ' ShipDate follows the conditional date rule. An empty ship date leaves
                        ' the stored one untouched.
                        If oSalesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oSalesOrder.ShipDate))
                            SqlString &= ",ShipDate=@ShipDate"
                        End If
                        If oSalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oSalesOrder.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        SqlString &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If oSalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oSalesOrder.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' The money fields Subtotal, SalesTaxPercentage, SalesTaxTotal,
                        ' TotalAmount, ExchangeRate and TotalAmountInHomeCurrency are all
                        ' conditional. An empty value keeps the stored number, and this update
                        ' never sets any of them to NULL.
                        If oSalesOrder.Subtotal <> "" Then
                            ' Convert.ToDecimal parses using the current culture's number format.
                            ' A value it cannot read throws, and the order is skipped.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oSalesOrder.Subtotal))
                            SqlString &= ",Subtotal=@Subtotal"
                        End If
                        ' The item sales tax reference is an always-assigned pair, so a removed
                        ' tax item clears both of its columns.
                        If oSalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oSalesOrder.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        SqlString &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If oSalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oSalesOrder.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        ' The percentage is stored exactly as the Decimal parsed from the text. No
                        ' scaling is applied here, so the stored value keeps whatever scale the
                        ' source uses.
                        If oSalesOrder.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oSalesOrder.SalesTaxPercentage))
                            SqlString &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If oSalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oSalesOrder.SalesTaxTotal))
                            SqlString &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If oSalesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesOrder.TotalAmount))
                            SqlString &= ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency reference pair is conditional, like the sales rep pair. An
                        ' empty value keeps the stored currency.
                        If oSalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oSalesOrder.CurrencyRef_ListID)
                            SqlString &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If oSalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oSalesOrder.CurrencyRef_FullName)
                            SqlString &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is bound as Decimal, which keeps the parsed digits exactly
                        ' instead of rounding them through a binary floating type.
                        If oSalesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oSalesOrder.ExchangeRate))
                            SqlString &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If oSalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesOrder.TotalAmountInHomeCurrency))
                            SqlString &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If oSalesOrder.IsManuallyClosed <> "" Then
                            ' Convert.ToBoolean of a string accepts only "True" or "False", in any
                            ' case. Any other text, such as "1", throws and the order is skipped.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(oSalesOrder.IsManuallyClosed))
                            SqlString &= ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        ' IsFullyInvoiced and the other flags below are conditional. A flag can be
                        ' switched between true and false by this update, but an empty value
                        ' leaves the stored flag as it was.
                        If oSalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(oSalesOrder.IsFullyInvoiced))
                            SqlString &= ",IsFullyInvoiced=@IsFullyInvoiced"
                        End If
                        ' Memo is always assigned, so clearing the memo at the source writes NULL.
                        If oSalesOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oSalesOrder.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        SqlString &= ",Memo=@Memo"
                        If oSalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oSalesOrder.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        SqlString &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        If oSalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oSalesOrder.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        SqlString &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded use the same Boolean
                        ' conversion and the same rule of being skipped when empty.
                        If oSalesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oSalesOrder.IsToBePrinted))
                            SqlString &= ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If oSalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oSalesOrder.IsToBeEmailed))
                            SqlString &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If oSalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oSalesOrder.IsTaxIncluded))
                            SqlString &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The customer sales tax code pair is conditional, unlike most other
                        ' references in this statement. An empty value keeps the stored code.
                        If oSalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oSalesOrder.CustSalesTaxCodeRef_ListID)
                            SqlString &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If oSalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oSalesOrder.CustSalesTaxCodeRef_FullName)
                            SqlString &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is always assigned and becomes NULL when empty.
                        If oSalesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oSalesOrder.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        SqlString &= ",Other=@Other"
                        ' ExternalGUID is passed as text and only when present. No format check is
                        ' made on it here.
                        If oSalesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oSalesOrder.ExternalGUID)
                            SqlString &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen CustomField columns are always assigned and become NULL when
                        ' empty. The insert branch also always lists them, so both branches leave
                        ' the same values in these columns for the same input.
                        If oSalesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oSalesOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField1=@CustomField1"
                        If oSalesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oSalesOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField2=@CustomField2"
                        If oSalesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oSalesOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField3=@CustomField3"
                        If oSalesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oSalesOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField4=@CustomField4"
                        If oSalesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oSalesOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField5=@CustomField5"
                        If oSalesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oSalesOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField6=@CustomField6"
                        If oSalesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oSalesOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField7=@CustomField7"
                        If oSalesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oSalesOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField8=@CustomField8"
                        If oSalesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oSalesOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField9=@CustomField9"
                        If oSalesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oSalesOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField10=@CustomField10"
                        If oSalesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oSalesOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField11=@CustomField11"
                        If oSalesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oSalesOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField12=@CustomField12"
                        If oSalesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oSalesOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField13=@CustomField13"
                        If oSalesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oSalesOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField14=@CustomField14"
                        If oSalesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oSalesOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        SqlString &= ",CustomField15=@CustomField15"
                        ' UserData is only written when it is non-empty, so an empty value keeps
                        ' the stored one.
                        If oSalesOrder.UserData <> "" Then
                            ' UserData is the last assignment before the WHERE. A new column added
                            ' to this statement belongs above the Replace call, with a leading
                            ' comma like the others.
                            .Parameters.AddWithValue("@UserData", oSalesOrder.UserData)
                            SqlString &= ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified set, the text so far
                        ' starts with "UPDATE salesorder Set ,TimeModified=@TimeModified", and
                        ' Replace turns it into "UPDATE salesorder Set
                        ' TimeModified=@TimeModified". The match is case sensitive and includes
                        ' the table name, so it has to change whenever the opening text changes.
                        SqlString = SqlString.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        ' The WHERE filters only on TxnID. Every row carrying that TxnID is
                        ' updated, so with duplicate rows the count above is greater than one and
                        ' all of them receive the same values.
                        If oSalesOrder.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", oSalesOrder.TxnID)
                            SqlString &= " WHERE TxnID=@TxnID"
                        End If
                        ' The command is bound to the shared open connection only after the text
                        ' and parameters are built.
                        .Connection = oConnMySQL
                        ' CommandType.Text is already the default for a new command. Setting it
                        ' states that CommandText is plain SQL, not a stored procedure name.
                        .CommandType = CommandType.Text
                        .CommandText = SqlString
                    End With

                    ' The order is counted as updated whatever number of rows the statement
                    ' actually changed.
                    commandMySQL.ExecuteNonQuery()
                    ' Dispose releases the command only. The connection and any later statements
                    ' on it are unaffected.
                    commandMySQL.Dispose()
                    ' gRowsUpdated is only incremented in this method, never reset, so it keeps
                    ' counting across calls along with gRowsAdded.
                    gRowsUpdated += 1
                Else
                    ' Both lists start empty, so the first field appended, TxnID, produces "TxnID"
                    ' and "@TxnID" with no leading comma.
                    SqlParams = ""
                    sParams = ""
                    SqlString = "INSERT INTO salesorder ( "
                    ' As in the update branch, a new command is created for each order so no
                    ' parameter from an earlier statement is present.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only column added without a leading comma, so it has to
                        ' stay first. The column list is well formed only when it is present.
                        If oSalesOrder.TxnID <> "" Then
                            ' This code runs no uniqueness check of its own. Whether a second row
                            ' with the same TxnID can be inserted depends on the existence check
                            ' having returned a count for this TxnID and on the table's own
                            ' constraints.
                            .Parameters.AddWithValue("@TxnID", oSalesOrder.TxnID)
                            SqlParams &= "TxnID"
                            sParams &= "@TxnID"
                        End If
                        ' On insert an empty field is left out of the column list, so the column
                        ' gets the table default. This differs from the update branch, where many
                        ' of the same text fields are written as NULL.
                        If oSalesOrder.TimeCreated <> "" Then
                            ' Dates on insert are parsed the same way as on update, so an order
                            ' whose date text cannot be read fails in either branch and the choice
                            ' of branch does not change that.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oSalesOrder.TimeCreated))
                            SqlParams &= ",TimeCreated"
                            sParams &= ",@TimeCreated"
                        End If
                        If oSalesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oSalesOrder.TimeModified))
                            SqlParams &= ",TimeModified"
                            sParams &= ",@TimeModified"
                        End If
                        If oSalesOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oSalesOrder.EditSequence)
                            SqlParams &= ",EditSequence"
                            sParams &= ",@EditSequence"
                        End If
                        ' TxnNumber is bound as an Int32 here as well. Text that parses on update
                        ' also parses on insert.
                        If oSalesOrder.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oSalesOrder.TxnNumber))
                            SqlParams &= ",TxnNumber"
                            sParams &= ",@TxnNumber"
                        End If
                        ' Example: an order with TxnID set and only CustomerRef_ListID filled
                        ' among the optional fields produces the column list
                        ' "TxnID,CustomerRef_ListID,CustomField1,...,CustomField15", with the same
                        ' names prefixed by @ in the VALUES list.
                        If oSalesOrder.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oSalesOrder.CustomerRef_ListID)
                            SqlParams &= ",CustomerRef_ListID"
                            sParams &= ",@CustomerRef_ListID"
                        End If
                        If oSalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oSalesOrder.CustomerRef_FullName)
                            SqlParams &= ",CustomerRef_FullName"
                            sParams &= ",@CustomerRef_FullName"
                        End If
                        If oSalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oSalesOrder.ClassRef_ListID)
                            SqlParams &= ",ClassRef_ListID"
                            sParams &= ",@ClassRef_ListID"
                        End If
                        If oSalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oSalesOrder.ClassRef_FullName)
                            SqlParams &= ",ClassRef_FullName"
                            sParams &= ",@ClassRef_FullName"
                        End If
                        If oSalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oSalesOrder.TemplateRef_ListID)
                            SqlParams &= ",TemplateRef_ListID"
                            sParams &= ",@TemplateRef_ListID"
                        End If
                        If oSalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oSalesOrder.TemplateRef_FullName)
                            SqlParams &= ",TemplateRef_FullName"
                            sParams &= ",@TemplateRef_FullName"
                        End If
                        ' TxnDate is listed only when present. An order without one gets whatever
                        ' the table supplies for that column.
                        If oSalesOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oSalesOrder.TxnDate))
                            SqlParams &= ",TxnDate"
                            sParams &= ",@TxnDate"
                        End If
                        If oSalesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oSalesOrder.RefNumber)
                            SqlParams &= ",RefNumber"
                            sParams &= ",@RefNumber"
                        End If
                        ' Address lines are listed one by one, so an address with two lines sends
                        ' only Addr1 and Addr2, and the remaining address columns receive the
                        ' table default.
                        If oSalesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oSalesOrder.BillAddress_Addr1)
                            SqlParams &= ",BillAddress_Addr1"
                            sParams &= ",@BillAddress_Addr1"
                        End If
                        If oSalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oSalesOrder.BillAddress_Addr2)
                            SqlParams &= ",BillAddress_Addr2"
                            sParams &= ",@BillAddress_Addr2"
                        End If
                        If oSalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oSalesOrder.BillAddress_Addr3)
                            SqlParams &= ",BillAddress_Addr3"
                            sParams &= ",@BillAddress_Addr3"
                        End If
                        If oSalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oSalesOrder.BillAddress_Addr4)
                            SqlParams &= ",BillAddress_Addr4"
                            sParams &= ",@BillAddress_Addr4"
                        End If
                        If oSalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oSalesOrder.BillAddress_Addr5)
                            SqlParams &= ",BillAddress_Addr5"
                            sParams &= ",@BillAddress_Addr5"
                        End If
                        If oSalesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oSalesOrder.BillAddress_City)
                            SqlParams &= ",BillAddress_City"
                            sParams &= ",@BillAddress_City"
                        End If
                        If oSalesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oSalesOrder.BillAddress_State)
                            SqlParams &= ",BillAddress_State"
                            sParams &= ",@BillAddress_State"
                        End If
                        If oSalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oSalesOrder.BillAddress_PostalCode)
                            SqlParams &= ",BillAddress_PostalCode"
                            sParams &= ",@BillAddress_PostalCode"
                        End If
                        If oSalesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oSalesOrder.BillAddress_Country)
                            SqlParams &= ",BillAddress_Country"
                            sParams &= ",@BillAddress_Country"
                        End If
                        If oSalesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oSalesOrder.BillAddress_Note)
                            SqlParams &= ",BillAddress_Note"
                            sParams &= ",@BillAddress_Note"
                        End If
                        If oSalesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oSalesOrder.ShipAddress_Addr1)
                            SqlParams &= ",ShipAddress_Addr1"
                            sParams &= ",@ShipAddress_Addr1"
                        End If
                        If oSalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oSalesOrder.ShipAddress_Addr2)
                            SqlParams &= ",ShipAddress_Addr2"
                            sParams &= ",@ShipAddress_Addr2"
                        End If
                        If oSalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oSalesOrder.ShipAddress_Addr3)
                            SqlParams &= ",ShipAddress_Addr3"
                            sParams &= ",@ShipAddress_Addr3"
                        End If
                        If oSalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oSalesOrder.ShipAddress_Addr4)
                            SqlParams &= ",ShipAddress_Addr4"
                            sParams &= ",@ShipAddress_Addr4"
                        End If
                        If oSalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oSalesOrder.ShipAddress_Addr5)
                            SqlParams &= ",ShipAddress_Addr5"
                            sParams &= ",@ShipAddress_Addr5"
                        End If
                        If oSalesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oSalesOrder.ShipAddress_City)
                            SqlParams &= ",ShipAddress_City"
                            sParams &= ",@ShipAddress_City"
                        End If
                        If oSalesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oSalesOrder.ShipAddress_State)
                            SqlParams &= ",ShipAddress_State"
                            sParams &= ",@ShipAddress_State"
                        End If
                        If oSalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oSalesOrder.ShipAddress_PostalCode)
                            SqlParams &= ",ShipAddress_PostalCode"
                            sParams &= ",@ShipAddress_PostalCode"
                        End If
                        If oSalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oSalesOrder.ShipAddress_Country)
                            SqlParams &= ",ShipAddress_Country"
                            sParams &= ",@ShipAddress_Country"
                        End If
                        If oSalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oSalesOrder.ShipAddress_Note)
                            SqlParams &= ",ShipAddress_Note"
                            sParams &= ",@ShipAddress_Note"
                        End If
                        ' PONumber, like the other text fields in this branch, is listed only when
                        ' non-empty.
                        If oSalesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oSalesOrder.PONumber)
                            SqlParams &= ",PONumber"
                            sParams &= ",@PONumber"
                        End If
                        If oSalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oSalesOrder.TermsRef_ListID)
                            SqlParams &= ",TermsRef_ListID"
                            sParams &= ",@TermsRef_ListID"
                        End If
                        If oSalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oSalesOrder.TermsRef_FullName)
                            SqlParams &= ",TermsRef_FullName"
                            sParams &= ",@TermsRef_FullName"
                        End If
                        If oSalesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oSalesOrder.DueDate))
                            SqlParams &= ",DueDate"
                            sParams &= ",@DueDate"
                        End If
                        If oSalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oSalesOrder.SalesRepRef_ListID)
                            SqlParams &= ",SalesRepRef_ListID"
                            sParams &= ",@SalesRepRef_ListID"
                        End If
                        If oSalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oSalesOrder.SalesRepRef_FullName)
                            SqlParams &= ",SalesRepRef_FullName"
                            sParams &= ",@SalesRepRef_FullName"
                        End If
                        ' FOB follows the listed-only-when-present rule on insert, unlike the
                        ' update, where it is always assigned.
                        If oSalesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oSalesOrder.FOB)
                            SqlParams &= ",FOB"
                            sParams &= ",@FOB"
                        End If
                        If oSalesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oSalesOrder.ShipDate))
                            SqlParams &= ",ShipDate"
                            sParams &= ",@ShipDate"
                        End If
                        If oSalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oSalesOrder.ShipMethodRef_ListID)
                            SqlParams &= ",ShipMethodRef_ListID"
                            sParams &= ",@ShipMethodRef_ListID"
                        End If
                        If oSalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oSalesOrder.ShipMethodRef_FullName)
                            SqlParams &= ",ShipMethodRef_FullName"
                            sParams &= ",@ShipMethodRef_FullName"
                        End If
                        ' Money values are parsed with Convert.ToDecimal here too. A value that
                        ' fails in one branch fails in the other, so a bad amount stops the order
                        ' whatever branch it takes.
                        If oSalesOrder.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oSalesOrder.Subtotal))
                            SqlParams &= ",Subtotal"
                            sParams &= ",@Subtotal"
                        End If
                        If oSalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oSalesOrder.ItemSalesTaxRef_ListID)
                            SqlParams &= ",ItemSalesTaxRef_ListID"
                            sParams &= ",@ItemSalesTaxRef_ListID"
                        End If
                        If oSalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oSalesOrder.ItemSalesTaxRef_FullName)
                            SqlParams &= ",ItemSalesTaxRef_FullName"
                            sParams &= ",@ItemSalesTaxRef_FullName"
                        End If
                        If oSalesOrder.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oSalesOrder.SalesTaxPercentage))
                            SqlParams &= ",SalesTaxPercentage"
                            sParams &= ",@SalesTaxPercentage"
                        End If
                        If oSalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oSalesOrder.SalesTaxTotal))
                            SqlParams &= ",SalesTaxTotal"
                            sParams &= ",@SalesTaxTotal"
                        End If
                        If oSalesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesOrder.TotalAmount))
                            SqlParams &= ",TotalAmount"
                            sParams &= ",@TotalAmount"
                        End If
                        If oSalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oSalesOrder.CurrencyRef_ListID)
                            SqlParams &= ",CurrencyRef_ListID"
                            sParams &= ",@CurrencyRef_ListID"
                        End If
                        If oSalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oSalesOrder.CurrencyRef_FullName)
                            SqlParams &= ",CurrencyRef_FullName"
                            sParams &= ",@CurrencyRef_FullName"
                        End If
                        If oSalesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oSalesOrder.ExchangeRate))
                            SqlParams &= ",ExchangeRate"
                            sParams &= ",@ExchangeRate"
                        End If
                        If oSalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesOrder.TotalAmountInHomeCurrency))
                            SqlParams &= ",TotalAmountInHomeCurrency"
                            sParams &= ",@TotalAmountInHomeCurrency"
                        End If
                        ' Flags are bound as Boolean values, not as the text "True" or "False".
                        ' The provider converts them for the column.
                        If oSalesOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(oSalesOrder.IsManuallyClosed))
                            SqlParams &= ",IsManuallyClosed"
                            sParams &= ",@IsManuallyClosed"
                        End If
                        If oSalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(oSalesOrder.IsFullyInvoiced))
                            SqlParams &= ",IsFullyInvoiced"
                            sParams &= ",@IsFullyInvoiced"
                        End If
                        If oSalesOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", oSalesOrder.Memo)
                            SqlParams &= ",Memo"
                            sParams &= ",@Memo"
                        End If
                        If oSalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oSalesOrder.CustomerMsgRef_ListID)
                            SqlParams &= ",CustomerMsgRef_ListID"
                            sParams &= ",@CustomerMsgRef_ListID"
                        End If
                        If oSalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oSalesOrder.CustomerMsgRef_FullName)
                            SqlParams &= ",CustomerMsgRef_FullName"
                            sParams &= ",@CustomerMsgRef_FullName"
                        End If
                        If oSalesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oSalesOrder.IsToBePrinted))
                            SqlParams &= ",IsToBePrinted"
                            sParams &= ",@IsToBePrinted"
                        End If
                        If oSalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oSalesOrder.IsToBeEmailed))
                            SqlParams &= ",IsToBeEmailed"
                            sParams &= ",@IsToBeEmailed"
                        End If
                        If oSalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oSalesOrder.IsTaxIncluded))
                            SqlParams &= ",IsTaxIncluded"
                            sParams &= ",@IsTaxIncluded"
                        End If
                        If oSalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oSalesOrder.CustSalesTaxCodeRef_ListID)
                            SqlParams &= ",CustSalesTaxCodeRef_ListID"
                            sParams &= ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If oSalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oSalesOrder.CustSalesTaxCodeRef_FullName)
                            SqlParams &= ",CustSalesTaxCodeRef_FullName"
                            sParams &= ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If oSalesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oSalesOrder.Other)
                            SqlParams &= ",Other"
                            sParams &= ",@Other"
                        End If
                        ' ExternalGUID is inserted as text without any format check.
                        If oSalesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oSalesOrder.ExternalGUID)
                            SqlParams &= ",ExternalGUID"
                            sParams &= ",@ExternalGUID"
                        End If
                        ' CustomField1 to CustomField15 are always listed, unlike the fields
                        ' above. An empty value is inserted as an explicit NULL instead of the
                        ' column default.
                        If oSalesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oSalesOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column name and placeholder are appended after the If/Else, so they
                        ' are added in both branches and always match the parameter bound just
                        ' above.
                        SqlParams &= ",CustomField1"
                        sParams &= ",@CustomField1"
                        If oSalesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oSalesOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField2"
                        sParams &= ",@CustomField2"
                        If oSalesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oSalesOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField3"
                        sParams &= ",@CustomField3"
                        If oSalesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oSalesOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField4"
                        sParams &= ",@CustomField4"
                        If oSalesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oSalesOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField5"
                        sParams &= ",@CustomField5"
                        If oSalesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oSalesOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField6"
                        sParams &= ",@CustomField6"
                        If oSalesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oSalesOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField7"
                        sParams &= ",@CustomField7"
                        If oSalesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oSalesOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField8"
                        sParams &= ",@CustomField8"
                        If oSalesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oSalesOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField9"
                        sParams &= ",@CustomField9"
                        If oSalesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oSalesOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField10"
                        sParams &= ",@CustomField10"
                        If oSalesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oSalesOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField11"
                        sParams &= ",@CustomField11"
                        If oSalesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oSalesOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField12"
                        sParams &= ",@CustomField12"
                        If oSalesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oSalesOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField13"
                        sParams &= ",@CustomField13"
                        If oSalesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oSalesOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField14"
                        sParams &= ",@CustomField14"
                        If oSalesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oSalesOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        SqlParams &= ",CustomField15"
                        sParams &= ",@CustomField15"
                        ' UserData is left out when empty, so the column gets its default on
                        ' insert.
                        If oSalesOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oSalesOrder.UserData)
                            SqlParams &= ",UserData"
                            sParams &= ",@UserData"
                        End If
                        ' SqlParams and sParams are built in step, one column name and one
                        ' placeholder per field, in the same order. Adding a field to only one of
                        ' them breaks the VALUES list.
                        SqlString &= SqlParams & " ) VALUES ( " & sParams & " )"
                        ' The finished statement uses the same open shared connection as the
                        ' existence check and the update branch.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SqlString
                    End With

                    ' If the server rejects the row, for example because a listed column is
                    ' missing or a constraint fails, ExecuteNonQuery throws. The order then
                    ' reaches the catch without incrementing gRowsAdded.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposing here rather than in the catch covers the success path. The catch
                    ' handles disposal when ExecuteNonQuery throws.
                    commandMySQL.Dispose()
                    ' The order is counted as added once the INSERT runs without an exception.
                    gRowsAdded += 1
                End If
                ' Progress is reported only after a successful write. The first argument is the
                ' running total of inserted and updated orders.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals count only orders whose header row was written without error. The
                ' child passes below still run for every order in the list, including ones whose
                ' header write failed.
                childRowsAdded += oSalesOrder.linkedTxnList.Count
                ' An order whose header write failed adds nothing to these totals, but its
                ' children are still written by the passes below. Example: two orders with 3 lines
                ' each, first header failing, give childRowsLineAdded 3, while the line pass
                ' writes 6 rows and raises positions 1 to 3 twice, each time against the total 3.
                childRowsLineAdded += oSalesOrder.salesOrderLineRetList.Count
                ' This adds the number of groups, not the lines nested inside them, so the group
                ' pass's progress total ignores nested lines.
                childRowsLineGroupAdded += oSalesOrder.salesOrderLineGroupRetList.Count
            Catch ex As Exception
                ' The throw skipped the Dispose call that follows ExecuteNonQuery, so the command
                ' is disposed here.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' SqlString holds placeholders, not values, so the log shows the statement without
                ' data. A conversion error is thrown while the statement is still being built, so
                ' the logged text then ends just before the field that failed.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oSalesOrder.TxnID & ". " & SqlString & " " & ex.Message, gMyName, False)
                ' Neither handler rethrows, so the For Each goes on with the next order and the
                ' caller of this method never sees the exception.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        'Populating sub tables
        If gSupportSubTablesPopulate Then
            '#############linkedtxn############################
            For Each mySalesOrder In _salesOrderList
                ' An order with an empty list skips the delete as well. Any linked transaction
                ' rows already stored for it are left unchanged, not cleared.
                If mySalesOrder.linkedTxnList.Count > 0 Then
                    ' All of an order's linked transactions share one Try, so the first row that
                    ' fails ends this order's linked transactions, and the pass moves on to the
                    ' next order.
                    Try
                        ' Cancel is checked only for orders that have linked transactions. Leaving
                        ' here skips the rest of this pass and both passes after it.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The old rows for this order are removed first, so the inserts below
                        ' replace rather than add to them. No transaction joins the two steps, so
                        ' a failing insert leaves only the rows written before it.
                        DeleteChildRecordFromDB("linkedtxnret", mySalesOrder.TxnID)
                        ' The table name is raised only after the delete has been called. A
                        ' handler receiving "LinkedTxn" can assume this order's old linked rows
                        ' were passed to DeleteChildRecordFromDB.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' The position restarts for each order, so events report a row's place
                        ' within this order, not within the whole pass.
                        gRowsLineAdded = 0
                        ' gRowsLineAdded is this row's position within the current order, starting
                        ' at 1. The second ChildRecordEvent argument is the running total
                        ' collected in the first loop.
                        For Each row In mySalesOrder.linkedTxnList
                            ' Example: for an order with 3 linked transactions while
                            ' childRowsAdded is 7, the events carry (1,7), (2,7) and (3,7).
                            gRowsLineAdded += 1
                            ' CInt throws an OverflowException if either Long exceeds the Integer
                            ' range. That exception is handled by this order's catch like any
                            ' other error.
                            RaiseEvent ChildRecordEvent(CInt(gRowsLineAdded), CInt(childRowsAdded))
                            SqlParams = ""
                            sParams = ""
                            ' Each row is inserted with its own statement. No value from
                            ' mySalesOrder is written into the row; the only order-level value
                            ' used in this pass is the TxnID passed to the delete.
                            SqlString = "INSERT INTO linkedtxnret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' This is the linked transaction's own TxnID. As in the header
                                ' insert, it is the only column without a leading comma, so the
                                ' column list starts correctly only when it is present.
                                If row.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", row.TxnID)
                                    SqlParams &= "TxnID"
                                    sParams &= "@TxnID"
                                End If
                                If row.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", row.TxnType)
                                    SqlParams &= ",TxnType"
                                    sParams &= ",@TxnType"
                                End If
                                ' The linked transaction's date is parsed like the header dates,
                                ' so unreadable text abandons the remaining linked rows of this
                                ' order.
                                If row.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(row.TxnDate))
                                    SqlParams &= ",TxnDate"
                                    sParams &= ",@TxnDate"
                                End If
                                If row.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", row.RefNumber)
                                    SqlParams &= ",RefNumber"
                                    sParams &= ",@RefNumber"
                                End If
                                ' LinkType is stored as text exactly as received, with no check
                                ' against a set of values.
                                If row.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", row.LinkType)
                                    SqlParams &= ",LinkType"
                                    sParams &= ",@LinkType"
                                End If
                                ' The linked transaction's Amount is converted to Decimal. Text
                                ' that does not parse throws, which abandons this order's linked
                                ' transactions.
                                If row.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(row.Amount))
                                    SqlParams &= ",Amount"
                                    sParams &= ",@Amount"
                                End If
                                ' PARENT_IDKEY is written only when the source value is non-empty.
                                If row.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", row.PARENT_IDKEY)
                                    SqlParams &= ",PARENT_IDKEY"
                                    sParams &= ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out. Any other value is sent as its decimal text.
                                If row.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is written as "0", since only -1 is left
                                    ' out, so zero counts as a real sequence number here.
                                    .Parameters.AddWithValue("@SeqNum", row.SeqNum.ToString())
                                    SqlParams &= ",SeqNum"
                                    sParams &= ",@SeqNum"
                                End If

                                ' Example: a row with TxnID, TxnType and Amount set and SeqNum -1
                                ' gives "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount ) VALUES
                                ' ( @TxnID,@TxnType,@Amount )".
                                SqlString &= SqlParams & " ) VALUES ( " & sParams & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SqlString
                            End With

                            ' One statement runs per row, so an order with N linked transactions
                            ' costs one delete call plus N inserts.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is disposed after each row, and the next row creates a
                            ' new one. A failure mid-list leaves an undisposed command for the
                            ' catch to release.
                            commandMySQL.Dispose()
                        Next
                        ' An empty name signals that writing to this child table has finished for
                        ' the current order.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' SqlString is not cleared before DeleteChildRecordFromDB. If that call
                        ' throws, the logged SQL is the last statement built earlier in the
                        ' method, not the delete.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & mySalesOrder.TxnID & ". " & SqlString & " " & ex.Message, gMyName, False)
                        ' As in the header loop, the error is recorded and the pass continues with
                        ' the next order.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            '#############SalesOrderLineRet##################
            For Each mySalesOrder In _salesOrderList
                ' As with linked transactions, an empty line list means the order's existing
                ' salesorderlineret rows are kept, not removed.
                If mySalesOrder.salesOrderLineRetList.Count > 0 Then
                    ' Each order's lines share one Try, so one bad line ends that order's lines
                    ' only.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The delete runs before any insert and no transaction wraps them. A
                        ' failing insert leaves this order with only the lines written before it,
                        ' and the old rows are already gone.
                        DeleteChildRecordFromDB("salesorderlineret", mySalesOrder.TxnID)
                        ' The name is raised after the delete call and before the first line
                        ' insert, matching the order used in the linked transaction pass.
                        RaiseEvent ChildTableEvent("SalesOrderLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        ' The counter shared with the linked transaction pass is reset here, so
                        ' nothing from that pass carries into the line positions.
                        gRowsLineAdded = 0
                        For Each row In mySalesOrder.salesOrderLineRetList
                            gRowsLineAdded += 1
                            ' Example: an order with 4 lines while childRowsLineAdded is 10 raises
                            ' (1,10) through (4,10).
                            RaiseEvent ChildRecordEvent(CInt(gRowsLineAdded), CInt(childRowsLineAdded))
                            SqlParams = ""
                            sParams = ""
                            ' Plain lines are inserted one statement per line, each with its own
                            ' command.
                            SqlString = "INSERT INTO salesorderlineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID is the first column and the only one without a leading
                                ' comma, so the column list starts correctly only when it is
                                ' present.
                                If row.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", row.TxnLineID)
                                    SqlParams &= "TxnLineID"
                                    sParams &= "@TxnLineID"
                                End If
                                ' Line references are conditional pairs. An empty ListID or
                                ' FullName is left out and gets the column default, unlike the
                                ' header update, where many references become NULL.
                                If row.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", row.ItemRef_ListID)
                                    SqlParams &= ",ItemRef_ListID"
                                    sParams &= ",@ItemRef_ListID"
                                End If
                                If row.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", row.ItemRef_FullName)
                                    SqlParams &= ",ItemRef_FullName"
                                    sParams &= ",@ItemRef_FullName"
                                End If
                                ' The source field Desc is stored in the column named Description.
                                If row.Desc <> "" Then
                                    ' The line's Desc value is written to the Description column.
                                    .Parameters.AddWithValue("@Description", row.Desc)
                                    SqlParams &= ",Description"
                                    sParams &= ",@Description"
                                End If
                                ' Quantity, Rate, RatePercent, Amount and Invoiced are the decimal
                                ' fields of a line. All are parsed the same way and left out when
                                ' empty.
                                If row.Quantity <> "" Then
                                    ' Quantity is converted with the current culture. A value that
                                    ' does not parse abandons the remaining lines of this order.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(row.Quantity))
                                    SqlParams &= ",Quantity"
                                    sParams &= ",@Quantity"
                                End If
                                ' UnitOfMeasure is stored as text exactly as received.
                                If row.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", row.UnitOfMeasure)
                                    SqlParams &= ",UnitOfMeasure"
                                    sParams &= ",@UnitOfMeasure"
                                End If
                                ' The override unit-of-measure set is a conditional ListID and
                                ' FullName pair like the item reference.
                                If row.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", row.OverrideUOMSetRef_ListID)
                                    SqlParams &= ",OverrideUOMSetRef_ListID"
                                    sParams &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If row.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", row.OverrideUOMSetRef_FullName)
                                    SqlParams &= ",OverrideUOMSetRef_FullName"
                                    sParams &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are independent columns. Both are written
                                ' when both are present; this code does not check that only one is
                                ' set.
                                If row.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(row.Rate))
                                    SqlParams &= ",Rate"
                                    sParams &= ",@Rate"
                                End If
                                If row.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(row.RatePercent))
                                    SqlParams &= ",RatePercent"
                                    sParams &= ",@RatePercent"
                                End If
                                If row.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", row.ClassRef_ListID)
                                    SqlParams &= ",ClassRef_ListID"
                                    sParams &= ",@ClassRef_ListID"
                                End If
                                If row.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", row.ClassRef_FullName)
                                    SqlParams &= ",ClassRef_FullName"
                                    sParams &= ",@ClassRef_FullName"
                                End If
                                ' Amount is taken as given. It is not recomputed from Quantity and
                                ' Rate here.
                                If row.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(row.Amount))
                                    SqlParams &= ",Amount"
                                    sParams &= ",@Amount"
                                End If
                                ' The inventory site and site location references are conditional
                                ' pairs.
                                If row.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", row.InvSiteRef_ListID)
                                    SqlParams &= ",InvSiteRef_ListID"
                                    sParams &= ",@InvSiteRef_ListID"
                                End If
                                If row.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", row.InvSiteRef_FullName)
                                    SqlParams &= ",InvSiteRef_FullName"
                                    sParams &= ",@InvSiteRef_FullName"
                                End If
                                If row.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", row.InvSiteLocRef_ListID)
                                    SqlParams &= ",InvSiteLocRef_ListID"
                                    sParams &= ",@InvSiteLocRef_ListID"
                                End If
                                If row.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", row.InvSiteLocRef_FullName)
                                    SqlParams &= ",InvSiteLocRef_FullName"
                                    sParams &= ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are plain text, left out when empty.
                                If row.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", row.SerialNumber)
                                    SqlParams &= ",SerialNumber"
                                    sParams &= ",@SerialNumber"
                                End If
                                If row.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", row.LotNumber)
                                    SqlParams &= ",LotNumber"
                                    sParams &= ",@LotNumber"
                                End If
                                ' The line's sales tax code is a conditional pair, independent of
                                ' the header's customer sales tax code.
                                If row.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", row.SalesTaxCodeRef_ListID)
                                    SqlParams &= ",SalesTaxCodeRef_ListID"
                                    sParams &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If row.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", row.SalesTaxCodeRef_FullName)
                                    SqlParams &= ",SalesTaxCodeRef_FullName"
                                    sParams &= ",@SalesTaxCodeRef_FullName"
                                End If
                                ' Invoiced is stored as a Decimal, not as a flag.
                                If row.Invoiced <> "" Then
                                    .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(row.Invoiced))
                                    SqlParams &= ",Invoiced"
                                    sParams &= ",@Invoiced"
                                End If
                                ' The line flag is converted with Convert.ToBoolean, so only
                                ' "True" or "False" text passes.
                                If row.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(row.IsManuallyClosed))
                                    SqlParams &= ",IsManuallyClosed"
                                    sParams &= ",@IsManuallyClosed"
                                End If
                                ' Other1 and Other2 are plain text fields, left out when empty.
                                If row.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", row.Other1)
                                    SqlParams &= ",Other1"
                                    sParams &= ",@Other1"
                                End If
                                If row.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", row.Other2)
                                    SqlParams &= ",Other2"
                                    sParams &= ",@Other2"
                                End If
                                ' The same always-present CustomField rule as the header applies
                                ' to each line, so empty values become explicit NULLs.
                                If row.CustomField1 <> "" Then
                                    ' The CustomField parameter is bound in both branches, and its
                                    ' column and placeholder are appended after the If/Else,
                                    ' keeping the two lists in step.
                                    .Parameters.AddWithValue("@CustomField1", row.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField1"
                                sParams &= ",@CustomField1"
                                If row.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", row.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField2"
                                sParams &= ",@CustomField2"
                                If row.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", row.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField3"
                                sParams &= ",@CustomField3"
                                If row.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", row.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField4"
                                sParams &= ",@CustomField4"
                                If row.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", row.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField5"
                                sParams &= ",@CustomField5"
                                If row.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", row.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField6"
                                sParams &= ",@CustomField6"
                                If row.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", row.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField7"
                                sParams &= ",@CustomField7"
                                If row.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", row.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField8"
                                sParams &= ",@CustomField8"
                                If row.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", row.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField9"
                                sParams &= ",@CustomField9"
                                If row.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", row.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField10"
                                sParams &= ",@CustomField10"
                                If row.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", row.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField11"
                                sParams &= ",@CustomField11"
                                If row.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", row.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField12"
                                sParams &= ",@CustomField12"
                                If row.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", row.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField13"
                                sParams &= ",@CustomField13"
                                If row.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", row.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField14"
                                sParams &= ",@CustomField14"
                                If row.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", row.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField15"
                                sParams &= ",@CustomField15"
                                ' PARENT_IDKEY is listed only when non-empty. The order's TxnID is
                                ' not substituted for it when it is missing.
                                If row.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", row.PARENT_IDKEY)
                                    SqlParams &= ",PARENT_IDKEY"
                                    sParams &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when the source value is
                                ' non-empty. Otherwise the column takes its default.
                                If row.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", row.GroupPARENT_IDKEY)
                                    SqlParams &= ",GroupPARENT_IDKEY"
                                    sParams &= ",@GroupPARENT_IDKEY"
                                End If
                                ' As in the other child tables, -1 marks a missing SeqNum and the
                                ' column is left out.
                                If row.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", row.SeqNum.ToString())
                                    SqlParams &= ",SeqNum"
                                    sParams &= ",@SeqNum"
                                End If

                                ' Example: a line with TxnLineID, Quantity "2" and SeqNum 0 gives
                                ' the columns
                                ' "TxnLineID,Quantity,CustomField1,...,CustomField15,SeqNum" and
                                ' the matching placeholders. The fifteen CustomFields appear even
                                ' when all of them are NULL.
                                SqlString &= SqlParams & " ) VALUES ( " & sParams & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SqlString
                            End With

                            ' If this insert throws, the lines already inserted for this order
                            ' stay, and the remaining lines are not attempted.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' The empty name is raised only after every line of the order has been
                        ' inserted.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The command is disposed here because the throw skipped the Dispose that
                        ' follows ExecuteNonQuery.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' An error affects only this order's lines. The other orders in the list
                        ' are still processed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & mySalesOrder.TxnID & ". " & SqlString & " " & ex.Message, gMyName, False)
                        ' The pass then continues with the next order.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            '#############SalesOrderLineGroupRet##################
            For Each mySalesOrder In _salesOrderList
                ' This pass runs after the SalesOrderLineRet pass has finished for every order.
                ' The lines it inserts into salesorderlineret below therefore come after that
                ' pass's delete by TxnID and are not removed by it.
                If mySalesOrder.salesOrderLineGroupRetList.Count > 0 Then
                    ' All groups of an order, and the lines nested in them, share this one Try.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This delete and the inserts that follow do not share a transaction. If
                        ' any insert below throws, this order's group rows are already deleted,
                        ' and only the groups and nested lines inserted before the failure remain.
                        DeleteChildRecordFromDB("salesorderlinegroupret", mySalesOrder.TxnID)
                        ' The table name raised here is the group table, even though the nested
                        ' lines written below go to salesorderlineret.
                        RaiseEvent ChildTableEvent("SalesOrderLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        ' The group position restarts for each order.
                        gRowsLineGroupAdded = 0
                        ' Progress counts group rows only. The nested lines inserted below are
                        ' written without raising ChildRecordEvent.
                        For Each row In mySalesOrder.salesOrderLineGroupRetList
                            gRowsLineGroupAdded += 1
                            ' Example: an order with 2 groups while childRowsLineGroupAdded is 5
                            ' raises (1,5) and (2,5).
                            RaiseEvent ChildRecordEvent(CInt(gRowsLineGroupAdded), CInt(childRowsLineGroupAdded))
                            SqlParams = ""
                            sParams = ""
                            SqlString = "INSERT INTO salesorderlinegroupret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' The group's TxnLineID is the first column, and it is also the
                                ' value used below to clear this group's nested lines.
                                If row.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", row.TxnLineID)
                                    SqlParams &= "TxnLineID"
                                    sParams &= "@TxnLineID"
                                End If
                                ' The item group reference is a conditional ListID and FullName
                                ' pair.
                                If row.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", row.ItemGroupRef_ListID)
                                    SqlParams &= ",ItemGroupRef_ListID"
                                    sParams &= ",@ItemGroupRef_ListID"
                                End If
                                If row.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", row.ItemGroupRef_FullName)
                                    SqlParams &= ",ItemGroupRef_FullName"
                                    sParams &= ",@ItemGroupRef_FullName"
                                End If
                                If row.Desc <> "" Then
                                    ' The group's Desc value is written to the Description column.
                                    .Parameters.AddWithValue("@Description", row.Desc)
                                    SqlParams &= ",Description"
                                    sParams &= ",@Description"
                                End If
                                ' The group quantity is parsed as Decimal, and unreadable text
                                ' abandons the rest of this order's groups.
                                If row.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(row.Quantity))
                                    SqlParams &= ",Quantity"
                                    sParams &= ",@Quantity"
                                End If
                                ' IsPrintItemsInGroup must be "True" or "False" text, or the
                                ' conversion throws.
                                If row.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(row.IsPrintItemsInGroup))
                                    SqlParams &= ",IsPrintItemsInGroup"
                                    sParams &= ",@IsPrintItemsInGroup"
                                End If
                                ' The group's TotalAmount is stored as received. It is not
                                ' compared with the sum of the nested lines' amounts.
                                If row.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(row.TotalAmount))
                                    SqlParams &= ",TotalAmount"
                                    sParams &= ",@TotalAmount"
                                End If
                                ' Group rows follow the same CustomField rule, so each of the
                                ' fifteen is always written, as NULL when empty.
                                If row.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", row.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField1"
                                sParams &= ",@CustomField1"
                                If row.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", row.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField2"
                                sParams &= ",@CustomField2"
                                If row.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", row.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField3"
                                sParams &= ",@CustomField3"
                                If row.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", row.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField4"
                                sParams &= ",@CustomField4"
                                If row.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", row.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField5"
                                sParams &= ",@CustomField5"
                                If row.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", row.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField6"
                                sParams &= ",@CustomField6"
                                If row.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", row.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField7"
                                sParams &= ",@CustomField7"
                                If row.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", row.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField8"
                                sParams &= ",@CustomField8"
                                If row.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", row.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField9"
                                sParams &= ",@CustomField9"
                                If row.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", row.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField10"
                                sParams &= ",@CustomField10"
                                If row.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", row.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField11"
                                sParams &= ",@CustomField11"
                                If row.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", row.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField12"
                                sParams &= ",@CustomField12"
                                If row.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", row.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField13"
                                sParams &= ",@CustomField13"
                                If row.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", row.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField14"
                                sParams &= ",@CustomField14"
                                If row.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", row.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                SqlParams &= ",CustomField15"
                                sParams &= ",@CustomField15"
                                ' PARENT_IDKEY for a group is listed only when non-empty, as for
                                ' plain lines.
                                If row.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", row.PARENT_IDKEY)
                                    SqlParams &= ",PARENT_IDKEY"
                                    sParams &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written when present. Nothing here derives
                                ' it from the group's own TxnLineID.
                                If row.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", row.GroupPARENT_IDKEY)
                                    SqlParams &= ",GroupPARENT_IDKEY"
                                    sParams &= ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks a missing SeqNum, and the column is then left out of
                                ' the group row.
                                If row.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", row.SeqNum.ToString())
                                    SqlParams &= ",SeqNum"
                                    sParams &= ",@SeqNum"
                                End If

                                ' Example: a group with TxnLineID, ItemGroupRef_ListID and
                                ' Quantity set and SeqNum -1 gives the columns
                                ' "TxnLineID,ItemGroupRef_ListID,Quantity,CustomField1,...,CustomField15".
                                SqlString &= SqlParams & " ) VALUES ( " & sParams & " )"
                                ' The group insert uses the same shared connection as every other
                                ' statement in this method.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = SqlString
                            End With

                            ' The group row is inserted before DeleteChildGroupRecordFromDB runs,
                            ' so inserting the group and clearing its nested lines are two
                            ' separate statements in that order.
                            commandMySQL.ExecuteNonQuery()
                            ' The group row is written before its nested lines. An error in a
                            ' nested line therefore leaves this group row in the table.
                            commandMySQL.Dispose()

                            'Delete existing records of SalesOrderLineRet from the database when txnLineID match
                            DeleteChildGroupRecordFromDB("salesorderlineret", row.TxnLineID)
                            ' Nested lines go into the same salesorderlineret table as the order's
                            ' plain lines. They were cleared just above by this group's TxnLineID
                            ' rather than by the order's TxnID, so that clear happens once per
                            ' group, before its lines are written.
                            For Each SalesOrderLineRetRow In row.salesOrderLineRetList
                                ' Nested lines are built by the same rules as the plain lines of
                                ' the second pass, field for field. A change to one of these two
                                ' inserts usually has to be made in the other as well.
                                SqlParams = ""
                                sParams = ""
                                SqlString = "INSERT INTO salesorderlineret ( "
                                ' Each nested line gets its own command, disposed after it runs.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()
                                    ' The nested line's TxnLineID leads the column list, so the
                                    ' list starts correctly only when it is present.
                                    If SalesOrderLineRetRow.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", SalesOrderLineRetRow.TxnLineID)
                                        SqlParams &= "TxnLineID"
                                        sParams &= "@TxnLineID"
                                    End If
                                    If SalesOrderLineRetRow.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", SalesOrderLineRetRow.ItemRef_ListID)
                                        SqlParams &= ",ItemRef_ListID"
                                        sParams &= ",@ItemRef_ListID"
                                    End If
                                    If SalesOrderLineRetRow.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", SalesOrderLineRetRow.ItemRef_FullName)
                                        SqlParams &= ",ItemRef_FullName"
                                        sParams &= ",@ItemRef_FullName"
                                    End If
                                    If SalesOrderLineRetRow.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", SalesOrderLineRetRow.Desc)
                                        SqlParams &= ",Description"
                                        sParams &= ",@Description"
                                    End If
                                    ' Nested quantities are parsed as Decimal. A parse failure
                                    ' ends the whole order's group work, including later groups.
                                    If SalesOrderLineRetRow.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(SalesOrderLineRetRow.Quantity))
                                        SqlParams &= ",Quantity"
                                        sParams &= ",@Quantity"
                                    End If
                                    If SalesOrderLineRetRow.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", SalesOrderLineRetRow.UnitOfMeasure)
                                        SqlParams &= ",UnitOfMeasure"
                                        sParams &= ",@UnitOfMeasure"
                                    End If
                                    If SalesOrderLineRetRow.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", SalesOrderLineRetRow.OverrideUOMSetRef_ListID)
                                        SqlParams &= ",OverrideUOMSetRef_ListID"
                                        sParams &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If SalesOrderLineRetRow.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", SalesOrderLineRetRow.OverrideUOMSetRef_FullName)
                                        SqlParams &= ",OverrideUOMSetRef_FullName"
                                        sParams &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If SalesOrderLineRetRow.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(SalesOrderLineRetRow.Rate))
                                        SqlParams &= ",Rate"
                                        sParams &= ",@Rate"
                                    End If
                                    If SalesOrderLineRetRow.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(SalesOrderLineRetRow.RatePercent))
                                        SqlParams &= ",RatePercent"
                                        sParams &= ",@RatePercent"
                                    End If
                                    If SalesOrderLineRetRow.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", SalesOrderLineRetRow.ClassRef_ListID)
                                        SqlParams &= ",ClassRef_ListID"
                                        sParams &= ",@ClassRef_ListID"
                                    End If
                                    If SalesOrderLineRetRow.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", SalesOrderLineRetRow.ClassRef_FullName)
                                        SqlParams &= ",ClassRef_FullName"
                                        sParams &= ",@ClassRef_FullName"
                                    End If
                                    ' The nested line's Amount is stored as given, without being
                                    ' summed into the group's TotalAmount.
                                    If SalesOrderLineRetRow.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(SalesOrderLineRetRow.Amount))
                                        SqlParams &= ",Amount"
                                        sParams &= ",@Amount"
                                    End If
                                    If SalesOrderLineRetRow.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", SalesOrderLineRetRow.InvSiteRef_ListID)
                                        SqlParams &= ",InvSiteRef_ListID"
                                        sParams &= ",@InvSiteRef_ListID"
                                    End If
                                    If SalesOrderLineRetRow.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", SalesOrderLineRetRow.InvSiteRef_FullName)
                                        SqlParams &= ",InvSiteRef_FullName"
                                        sParams &= ",@InvSiteRef_FullName"
                                    End If
                                    If SalesOrderLineRetRow.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", SalesOrderLineRetRow.InvSiteLocRef_ListID)
                                        SqlParams &= ",InvSiteLocRef_ListID"
                                        sParams &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If SalesOrderLineRetRow.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", SalesOrderLineRetRow.InvSiteLocRef_FullName)
                                        SqlParams &= ",InvSiteLocRef_FullName"
                                        sParams &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If SalesOrderLineRetRow.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", SalesOrderLineRetRow.SerialNumber)
                                        SqlParams &= ",SerialNumber"
                                        sParams &= ",@SerialNumber"
                                    End If
                                    If SalesOrderLineRetRow.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", SalesOrderLineRetRow.LotNumber)
                                        SqlParams &= ",LotNumber"
                                        sParams &= ",@LotNumber"
                                    End If
                                    If SalesOrderLineRetRow.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", SalesOrderLineRetRow.SalesTaxCodeRef_ListID)
                                        SqlParams &= ",SalesTaxCodeRef_ListID"
                                        sParams &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If SalesOrderLineRetRow.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", SalesOrderLineRetRow.SalesTaxCodeRef_FullName)
                                        SqlParams &= ",SalesTaxCodeRef_FullName"
                                        sParams &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    ' Invoiced on a nested line is a Decimal, as on plain lines.
                                    If SalesOrderLineRetRow.Invoiced <> "" Then
                                        .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(SalesOrderLineRetRow.Invoiced))
                                        SqlParams &= ",Invoiced"
                                        sParams &= ",@Invoiced"
                                    End If
                                    ' The nested line flag requires "True" or "False" text.
                                    If SalesOrderLineRetRow.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(SalesOrderLineRetRow.IsManuallyClosed))
                                        SqlParams &= ",IsManuallyClosed"
                                        sParams &= ",@IsManuallyClosed"
                                    End If
                                    If SalesOrderLineRetRow.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", SalesOrderLineRetRow.Other1)
                                        SqlParams &= ",Other1"
                                        sParams &= ",@Other1"
                                    End If
                                    If SalesOrderLineRetRow.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", SalesOrderLineRetRow.Other2)
                                        SqlParams &= ",Other2"
                                        sParams &= ",@Other2"
                                    End If
                                    ' Nested lines also always carry all fifteen CustomField
                                    ' columns, with NULL for empty values.
                                    If SalesOrderLineRetRow.CustomField1 <> "" Then
                                        ' As on plain lines, each CustomField is bound in both
                                        ' branches and always appears in the column list.
                                        .Parameters.AddWithValue("@CustomField1", SalesOrderLineRetRow.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField1"
                                    sParams &= ",@CustomField1"
                                    If SalesOrderLineRetRow.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", SalesOrderLineRetRow.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField2"
                                    sParams &= ",@CustomField2"
                                    If SalesOrderLineRetRow.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", SalesOrderLineRetRow.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField3"
                                    sParams &= ",@CustomField3"
                                    If SalesOrderLineRetRow.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", SalesOrderLineRetRow.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField4"
                                    sParams &= ",@CustomField4"
                                    If SalesOrderLineRetRow.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", SalesOrderLineRetRow.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField5"
                                    sParams &= ",@CustomField5"
                                    If SalesOrderLineRetRow.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", SalesOrderLineRetRow.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField6"
                                    sParams &= ",@CustomField6"
                                    If SalesOrderLineRetRow.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", SalesOrderLineRetRow.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField7"
                                    sParams &= ",@CustomField7"
                                    If SalesOrderLineRetRow.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", SalesOrderLineRetRow.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField8"
                                    sParams &= ",@CustomField8"
                                    If SalesOrderLineRetRow.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", SalesOrderLineRetRow.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField9"
                                    sParams &= ",@CustomField9"
                                    If SalesOrderLineRetRow.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", SalesOrderLineRetRow.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField10"
                                    sParams &= ",@CustomField10"
                                    If SalesOrderLineRetRow.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", SalesOrderLineRetRow.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField11"
                                    sParams &= ",@CustomField11"
                                    If SalesOrderLineRetRow.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", SalesOrderLineRetRow.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField12"
                                    sParams &= ",@CustomField12"
                                    If SalesOrderLineRetRow.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", SalesOrderLineRetRow.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField13"
                                    sParams &= ",@CustomField13"
                                    If SalesOrderLineRetRow.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", SalesOrderLineRetRow.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField14"
                                    sParams &= ",@CustomField14"
                                    If SalesOrderLineRetRow.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", SalesOrderLineRetRow.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    SqlParams &= ",CustomField15"
                                    sParams &= ",@CustomField15"
                                    ' A nested line's PARENT_IDKEY is listed only when present.
                                    If SalesOrderLineRetRow.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", SalesOrderLineRetRow.PARENT_IDKEY)
                                        SqlParams &= ",PARENT_IDKEY"
                                        sParams &= ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when the nested line
                                    ' carries a value for it.
                                    If SalesOrderLineRetRow.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", SalesOrderLineRetRow.GroupPARENT_IDKEY)
                                        SqlParams &= ",GroupPARENT_IDKEY"
                                        sParams &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' Nested lines follow the same rule, so -1 leaves SeqNum out
                                    ' of the row.
                                    If SalesOrderLineRetRow.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", SalesOrderLineRetRow.SeqNum.ToString())
                                        SqlParams &= ",SeqNum"
                                        sParams &= ",@SeqNum"
                                    End If

                                    ' Example: a nested line with TxnLineID, ItemRef_ListID and
                                    ' GroupPARENT_IDKEY set and SeqNum 2 yields the columns
                                    ' TxnLineID, ItemRef_ListID, the fifteen CustomFields,
                                    ' GroupPARENT_IDKEY and SeqNum, in that order, with the
                                    ' matching placeholders.
                                    SqlString &= SqlParams & " ) VALUES ( " & sParams & " )"
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = SqlString
                                End With

                                ' A failing nested line jumps to the catch for the whole order, so
                                ' later nested lines and later groups of this order are not
                                ' written.
                                commandMySQL.ExecuteNonQuery()
                                ' Disposal follows each successful nested insert. A failed one is
                                ' disposed by the catch.
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' The empty name is raised once per order, after all of its groups and
                        ' nested lines are written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The catch disposes the command left by the failed group or nested
                        ' insert.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & mySalesOrder.TxnID & ". " & SqlString & " " & ex.Message, gMyName, False)
                        ' The group pass then continues with the next order. Since this is the
                        ' last pass, the method returns after the final order.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub

#End Region

End Class
