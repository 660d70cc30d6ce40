Imports System.Data.SqlClient

Partial Public Class SalesOrders

#Region "SQL Server db"
    ''' <summary>
    ''' Writes each sales order in the list to the salesorder table: as an UPDATE when the existence
    ''' check finds its TxnID, otherwise as an INSERT. When gSupportSubTablesPopulate is set, it
    ''' then rewrites the order's linked transactions, lines and line groups. Each order and each
    ''' child table has its own Try, so a failure is logged and processing moves on. oConnSQL must
    ''' be open before the call.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _salesOrderList As List(Of SalesOrder))
        ' sqlStr holds the statement being built for the current step and is what every Catch
        ' logs. After a failure, the log shows the statement text as far as building or running
        ' got.
        Dim sqlStr As String = ""
        Dim sqlStrValue As String = ""
        ' CmdStr has two jobs. It first holds the COUNT query text, and on the INSERT path it then
        ' collects the column list. It is reset to "" before every INSERT and before every child
        ' row. Without those resets, the COUNT text or the previous row's columns would end up in
        ' the next statement.
        Dim CmdStr As String = ""
        ' CmdStrValue collects the parameter placeholders that pair with the columns in CmdStr. It
        ' is emptied at the same points as CmdStr, so both lists grow in step from an empty start.
        Dim CmdStrValue As String = ""
        ' Declared once for the whole list and starting at 0, so the first order takes the INSERT
        ' branch when the existence check is skipped. It is not reset at the start of each order.
        Dim retval As Object = 0
        ' Running counts used as the total passed with ChildRecordEvent. Each one is added to
        ' after every written parent row and set back to 0 only when its child table finishes
        ' without an exception, so a total can span more than one order.
        Dim totalLinkedTxn As Long = 0
        ' Counts only the lines in each order's direct salesOrderLineRetList. Lines nested inside
        ' groups are written to the same salesorderlineret table but never add to this figure.
        Dim totalSalesOrderLineRet As Long = 0
        ' Counts group rows only, one per entry in salesOrderLineGroupRetList, whatever number of
        ' lines each group holds.
        Dim totalSalesOrderLineGroupRet As Long = 0

        ' Orders are written one at a time, in list order. Nothing wraps the loop in a
        ' transaction, so orders written before a failure or a cancel remain in the database.
        For Each oSalesOrder As SalesOrder In _salesOrderList
            ' This Try covers the cancel check, the existence query, building and running the
            ' parent statement, the progress event and the running totals. An exception anywhere
            ' in that span goes to the Catch below, which moves to the next order without touching
            ' its child tables.
            Try
                'stop processing if user stops
                If gCancel Then
                    ' Cancel is checked once per order and again before each child table, never
                    ' inside a row loop. A table that has started inserting is therefore finished
                    ' before the cancel takes effect. Exit Sub skips the remaining orders and
                    ' raises no further RecordEvent. Orders already written stay written.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                'prepare to insert into table
                sqlStr = ""
                ' Raised with the same text for every order, before the existence check. A
                ' listener therefore sees it even for an order whose write then fails.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")

                'check for existing record
                If gSupportUserDataField Or (gAppendData = "") Or (gTableHasRecords = True) Then
                    ' Only whether the count is zero matters. A TxnID stored more than once gives
                    ' a count above 1, which still takes the UPDATE path, and that UPDATE changes
                    ' every row with the TxnID.
                    CmdStr = "SELECT COUNT(*) FROM salesorder WHERE TxnID = @TxnID"
                    ' commandSQL and oConnSQL are shared members, not locals, and this command is
                    ' replaced by a new one for the UPDATE or INSERT. The connection must already
                    ' be open. Otherwise ExecuteScalar throws, and the order is skipped through
                    ' the Catch before anything is written.
                    commandSQL = New SqlClient.SqlCommand(CmdStr, oConnSQL)
                    ' If(x, "") sends an empty string when TxnID is Nothing, so the parameter
                    ' always carries a value. SqlClient reports a parameter whose Value is Nothing
                    ' as not supplied. An empty TxnID matches only rows stored with an empty
                    ' TxnID.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(oSalesOrder.TxnID, ""))
                    ' COUNT(*) returns exactly one row, so ExecuteScalar yields a boxed Integer
                    ' here and never Nothing. If this call throws, the Catch skips the order and
                    ' retval keeps whatever value it held before.
                    retval = commandSQL.ExecuteScalar
                End If


                ' retval holds the Integer returned by COUNT(*) as an Object, so this comparison
                ' is late bound and compiles only with Option Strict Off. Any count above 0 takes
                ' the UPDATE path. A count of 0, or the starting 0 when no check has run yet,
                ' takes the INSERT path.
                If retval > 0 Then
                    ' The text "UPDATE salesorder Set " must match the search string of the
                    ' Replace after the last SET fragment exactly, including case and the single
                    ' trailing space. If the two differ, a leading comma survives and the
                    ' statement fails to parse.
                    sqlStr = "UPDATE salesorder Set "
                    ' A new command for each statement, so no parameter from the COUNT query or
                    ' from the previous order is carried into this one.
                    commandSQL = New SqlClient.SqlCommand
                    'update
                    With commandSQL
                        ' The command was just created, so Clear finds nothing to remove. Each
                        ' parameter below is added once under its own name, and adding the same
                        ' name twice would make the statement fail when it runs.
                        .Parameters.Clear()
                        ' This fragment must stay first and keep its missing comma. Every later
                        ' SET fragment starts with ",", so when TimeCreated is empty the leading
                        ' comma after "Set" is removed before the WHERE is appended. A Nothing
                        ' string compares equal to "" in VB, so Nothing and empty are treated
                        ' alike in every test of this form.
                        If oSalesOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A day-and-month
                            ' string where both parts are 12 or less reads differently under en-US
                            ' than under en-GB. Text it cannot parse throws FormatException while
                            ' the statement is still being built. Nothing has been executed at
                            ' that point, so the whole order, children included, is skipped and
                            ' logged. The same applies to every Convert.ToDateTime below.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oSalesOrder.TimeCreated))
                            ' Worked example: with TimeCreated filled, sqlStr now reads "UPDATE
                            ' salesorder Set TimeCreated=@TimeCreated", and every later fragment
                            ' attaches after a comma.
                            sqlStr = sqlStr & "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified, like the other dates, amounts, booleans and several
                        ' references below, is appended only when non-empty. An empty value
                        ' therefore leaves the stored column as it was instead of clearing it.
                        If oSalesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oSalesOrder.TimeModified))
                            ' Worked example: with TimeCreated empty and TimeModified filled, the
                            ' text at this point is "UPDATE salesorder Set
                            ' ,TimeModified=@TimeModified". The Replace further down turns it into
                            ' "UPDATE salesorder Set TimeModified=@TimeModified".
                            sqlStr = sqlStr & ",TimeModified=@TimeModified"
                        End If

                        If oSalesOrder.EditSequence <> "" Then
                            ' EditSequence is bound as the received text with no conversion, so
                            ' its content can never make the statement-building step throw.
                            .Parameters.AddWithValue("@EditSequence", oSalesOrder.EditSequence)
                            sqlStr = sqlStr & ",EditSequence=@EditSequence"
                        End If

                        If oSalesOrder.TxnNumber <> "" Then
                            ' Integer.Parse accepts only digits with an optional sign and
                            ' surrounding spaces. "1,000" throws FormatException, and a value
                            ' above 2147483647 throws OverflowException. Either failure skips the
                            ' whole order before any statement runs.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oSalesOrder.TxnNumber))
                            ' AddWithValue with an Integer binds an int parameter, so the server
                            ' receives a number rather than the original text. For example, "0042"
                            ' arrives as 42, and its leading zeros are not kept.
                            sqlStr = sqlStr & ",TxnNumber=@TxnNumber"
                        End If

                        ' From here, plain-text fields are always part of the SET list and are
                        ' bound to NULL when empty, so an empty value clears the stored column.
                        ' Dates, amounts, booleans and a few references are handled the other way,
                        ' as described at TimeModified.
                        If oSalesOrder.CustomerRef_ListID <> "" Then
                            ' Only parameter names enter the SQL text, and every value travels
                            ' separately. A quote or semicolon inside a customer reference
                            ' therefore never changes the statement itself.
                            .Parameters.AddWithValue("@CustomerRef_ListID", oSalesOrder.CustomerRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which SqlClient sends as an explicit
                            ' SQL NULL. Binding Nothing instead would make SqlClient report the
                            ' parameter as not supplied, and the UPDATE would fail when it runs.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        ' The fragment sits outside the If so the column is set on both branches.
                        ' Moving it inside would make an empty value keep the old text instead of
                        ' writing NULL.
                        sqlStr = sqlStr & ",CustomerRef_ListID=@CustomerRef_ListID"

                        If oSalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oSalesOrder.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        ' The customer ListID and FullName are written as a pair on every UPDATE.
                        ' Unlike the sales rep reference, they cannot drift apart: an empty side
                        ' is stored as NULL next to the filled one.
                        sqlStr = sqlStr & ",CustomerRef_FullName=@CustomerRef_FullName"

                        ' The class and template references follow the same always-written rule.
                        ' An order whose class was cleared at the source gets NULL in both
                        ' ClassRef columns.
                        If oSalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oSalesOrder.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ClassRef_ListID=@ClassRef_ListID"

                        If oSalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oSalesOrder.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ClassRef_FullName=@ClassRef_FullName"

                        ' Worked example: an order that arrives with a template ListID but no
                        ' template FullName stores the new ListID and sets TemplateRef_FullName to
                        ' NULL.
                        If oSalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oSalesOrder.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",TemplateRef_ListID=@TemplateRef_ListID"

                        If oSalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oSalesOrder.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' TxnDate is appended only when non-empty, so an order whose TxnDate
                        ' arrives empty keeps the stored one. It follows the same parsing rules as
                        ' TimeCreated.
                        If oSalesOrder.TxnDate <> "" Then
                            ' AddWithValue with the parsed DateTime binds a datetime parameter. A
                            ' value outside the range of the column's date type gets past this
                            ' line and fails only when the statement runs, and the order's child
                            ' tables are then skipped as well.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oSalesOrder.TxnDate))
                            sqlStr = sqlStr & ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is written on every UPDATE, NULL when empty. On the INSERT
                        ' path the same empty value is left out of the column list instead.
                        If oSalesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oSalesOrder.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' Because RefNumber and the other always-written fragments exist, the SET
                        ' list is never empty. Even when every conditional field is blank, the
                        ' statement still sets the reference, address, memo and custom columns.
                        sqlStr = sqlStr & ",RefNumber=@RefNumber"

                        ' The address lines are always written. Example: an address that drops
                        ' from five lines to three sets BillAddress_Addr4 and BillAddress_Addr5 to
                        ' NULL rather than leaving the old text.
                        If oSalesOrder.BillAddress_Addr1 <> "" Then
                            ' Each address line is bound as received, with no trimming, so spaces
                            ' around the text reach the column unchanged.
                            .Parameters.AddWithValue("@BillAddress_Addr1", oSalesOrder.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Addr1=@BillAddress_Addr1"

                        If oSalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oSalesOrder.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Addr2=@BillAddress_Addr2"

                        If oSalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oSalesOrder.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Addr3=@BillAddress_Addr3"

                        If oSalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oSalesOrder.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Addr4=@BillAddress_Addr4"

                        If oSalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oSalesOrder.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Addr5=@BillAddress_Addr5"

                        ' City, state, postal code and country are plain text, written on every
                        ' UPDATE and set to NULL when empty. They are never checked against one
                        ' another.
                        If oSalesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oSalesOrder.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_City=@BillAddress_City"

                        If oSalesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oSalesOrder.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_State=@BillAddress_State"

                        If oSalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oSalesOrder.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        ' BillAddress_Country is treated like the street lines, so a country
                        ' removed at the source is cleared rather than kept.
                        If oSalesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oSalesOrder.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Country=@BillAddress_Country"

                        ' BillAddress_Note follows the address-line rule: it is written each time
                        ' and stored as NULL when empty.
                        If oSalesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oSalesOrder.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",BillAddress_Note=@BillAddress_Note"

                        ' The ship-to lines repeat the bill-to pattern. Both addresses are
                        ' rewritten in full on each UPDATE, so neither can keep a mix of old and
                        ' new lines.
                        If oSalesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oSalesOrder.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If oSalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oSalesOrder.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If oSalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oSalesOrder.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If oSalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oSalesOrder.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If oSalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oSalesOrder.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If oSalesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oSalesOrder.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_City=@ShipAddress_City"

                        If oSalesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oSalesOrder.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_State=@ShipAddress_State"

                        If oSalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oSalesOrder.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If oSalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oSalesOrder.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        ' ShipAddress_Country and ShipAddress_Note, like the bill-to versions, are
                        ' cleared when they arrive empty.
                        sqlStr = sqlStr & ",ShipAddress_Country=@ShipAddress_Country"

                        If oSalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oSalesOrder.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipAddress_Note=@ShipAddress_Note"

                        ' PONumber is written on each UPDATE, so a purchase-order number removed
                        ' at the source becomes NULL here.
                        If oSalesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oSalesOrder.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",PONumber=@PONumber"

                        ' The terms ListID and FullName are both always written. An order with no
                        ' terms stores NULL in both columns.
                        If oSalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oSalesOrder.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",TermsRef_ListID=@TermsRef_ListID"

                        If oSalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oSalesOrder.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",TermsRef_FullName=@TermsRef_FullName"

                        ' DueDate is conditional. A due date that arrives empty leaves the stored
                        ' one, while text that cannot be parsed throws and skips the whole order.
                        If oSalesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oSalesOrder.DueDate))
                            sqlStr = sqlStr & ",DueDate=@DueDate"
                        End If

                        ' Unlike CustomerRef and ClassRef, the sales rep reference is set only
                        ' when non-empty, so an empty ListID leaves the stored one in place.
                        ' Because ListID and FullName are tested separately, a row can end up with
                        ' a newer ListID next to an older FullName when only one of the two
                        ' arrives filled.
                        If oSalesOrder.SalesRepRef_ListID <> "" Then
                            ' The sales rep ListID is bound as text, without any check that it
                            ' matches a stored sales rep.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oSalesOrder.SalesRepRef_ListID)
                            sqlStr = sqlStr & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        ' Worked example: with a filled ListID and an empty FullName, only the
                        ' ListID fragment is appended, and the stored FullName stays as it was.
                        If oSalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oSalesOrder.SalesRepRef_FullName)
                            sqlStr = sqlStr & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' FOB is plain text, written on every UPDATE and set to NULL when empty.
                        If oSalesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oSalesOrder.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",FOB=@FOB"

                        ' ShipDate follows the DueDate rule. It is conditional, parsed with
                        ' Convert.ToDateTime, and text that cannot be read throws before anything
                        ' runs.
                        If oSalesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oSalesOrder.ShipDate))
                            sqlStr = sqlStr & ",ShipDate=@ShipDate"
                        End If

                        ' The ship method ListID and FullName are always written as a pair, with
                        ' NULL on any empty side.
                        If oSalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oSalesOrder.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"

                        If oSalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oSalesOrder.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"

                        If oSalesOrder.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the current culture and accepts group
                            ' separators. "1,234.50" gives 1234.50 under en-US, while under de-DE,
                            ' where "." separates digit groups, "12.5" gives 125. Text with a
                            ' currency sign or in exponent form throws FormatException. The same
                            ' applies to every Convert.ToDecimal below.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oSalesOrder.Subtotal))
                            ' AddWithValue with a Decimal binds a decimal parameter whose
                            ' precision and scale come from the value itself. Any fitting to the
                            ' column's own precision and scale happens on the server.
                            sqlStr = sqlStr & ",Subtotal=@Subtotal"
                        End If

                        ' Unlike CustSalesTaxCodeRef further down, the item sales tax reference is
                        ' always written, so it is cleared to NULL when it arrives empty.
                        If oSalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oSalesOrder.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If oSalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oSalesOrder.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        If oSalesOrder.SalesTaxPercentage <> "" Then
                            ' The percentage is stored exactly as parsed, with no scaling, so
                            ' "7.25" is written as 7.25, not 0.0725.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oSalesOrder.SalesTaxPercentage))
                            sqlStr = sqlStr & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal is conditional, like TotalAmount below. An empty total
                        ' leaves the stored amount as it was rather than setting it to zero or
                        ' NULL.
                        If oSalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oSalesOrder.SalesTaxTotal))
                            sqlStr = sqlStr & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' Worked example: under en-US, a TotalAmount of "1500.00" binds 1500.00.
                        ' An empty TotalAmount appends no fragment at all.
                        If oSalesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesOrder.TotalAmount))
                            sqlStr = sqlStr & ",TotalAmount=@TotalAmount"
                        End If

                        ' The currency reference, exchange rate and home-currency total are
                        ' written only when non-empty. An order that arrives without them keeps
                        ' the values already stored.
                        If oSalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oSalesOrder.CurrencyRef_ListID)
                            sqlStr = sqlStr & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        ' The currency FullName is tested apart from the ListID, so as with the
                        ' sales rep, only the filled one of the two is updated.
                        If oSalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oSalesOrder.CurrencyRef_FullName)
                            sqlStr = sqlStr & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate goes through Convert.ToDecimal like the amounts, so under
                        ' en-US "1.25" gives 1.25. An empty rate keeps the stored one.
                        If oSalesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oSalesOrder.ExchangeRate))
                            sqlStr = sqlStr & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' The home-currency total is conditional and independent of ExchangeRate.
                        ' One can be updated while the other keeps its stored value.
                        If oSalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesOrder.TotalAmountInHomeCurrency))
                            sqlStr = sqlStr & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If oSalesOrder.IsManuallyClosed <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' case and with surrounding spaces. "1", "0" or "yes" throw
                            ' FormatException and skip the whole order. The same holds for every
                            ' Convert.ToBoolean below.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(oSalesOrder.IsManuallyClosed))
                            ' Worked example: "true" and " False " both parse, and AddWithValue
                            ' with a Boolean binds a bit parameter holding 1 or 0.
                            sqlStr = sqlStr & ",IsManuallyClosed=@IsManuallyClosed"
                        End If

                        ' IsFullyInvoiced, like IsManuallyClosed, keeps the stored flag when it
                        ' arrives empty.
                        If oSalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(oSalesOrder.IsFullyInvoiced))
                            sqlStr = sqlStr & ",IsFullyInvoiced=@IsFullyInvoiced"
                        End If

                        If oSalesOrder.Memo <> "" Then
                            ' The parameter is named @FooMemo while the column is [Memo]. Renaming
                            ' either one means changing this call, the SET fragment and the INSERT
                            ' fragments together. The column name appears in brackets in both
                            ' statements.
                            .Parameters.AddWithValue("@FooMemo", oSalesOrder.Memo)
                        Else
                            ' DBNull here clears the stored memo, because the [Memo] fragment
                            ' below is appended on both branches.
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' The column name is in brackets and the placeholder is @FooMemo. Both
                        ' must stay exactly as written here for the UPDATE to match the bound
                        ' parameter.
                        sqlStr = sqlStr & ",[Memo]=@FooMemo"

                        ' The customer message reference is always written, with NULL in either
                        ' column that arrives empty.
                        If oSalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oSalesOrder.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        If oSalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oSalesOrder.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded are conditional booleans.
                        ' An empty value leaves each stored flag unchanged.
                        If oSalesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oSalesOrder.IsToBePrinted))
                            sqlStr = sqlStr & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If oSalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oSalesOrder.IsToBeEmailed))
                            sqlStr = sqlStr & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If oSalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oSalesOrder.IsTaxIncluded))
                            sqlStr = sqlStr & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer sales tax code is conditional, so the stored code survives
                        ' an order that arrives without one. Its ListID and FullName are checked
                        ' separately, as with the sales rep.
                        If oSalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oSalesOrder.CustSalesTaxCodeRef_ListID)
                            sqlStr = sqlStr & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If oSalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oSalesOrder.CustSalesTaxCodeRef_FullName)
                            sqlStr = sqlStr & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is plain text, always written, and set to NULL when empty.
                        If oSalesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oSalesOrder.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",Other=@Other"

                        ' ExternalGUID is passed as the received text, not as a parsed Guid.
                        ' AddWithValue binds it as a string, and any conversion to the column type
                        ' happens on the server.
                        If oSalesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oSalesOrder.ExternalGUID)
                            ' This fragment is appended only with a value, so a stored
                            ' ExternalGUID is never cleared by an UPDATE.
                            sqlStr = sqlStr & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' On UPDATE, all fifteen custom fields are written for every order. Worked
                        ' example: CustomField3 arriving empty stores NULL even if the column held
                        ' text before.
                        If oSalesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oSalesOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField1=@CustomField1"

                        If oSalesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oSalesOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField2=@CustomField2"

                        If oSalesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oSalesOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField3=@CustomField3"

                        If oSalesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oSalesOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField4=@CustomField4"

                        If oSalesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oSalesOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField5=@CustomField5"

                        If oSalesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oSalesOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField6=@CustomField6"

                        If oSalesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oSalesOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField7=@CustomField7"

                        If oSalesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oSalesOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField8=@CustomField8"

                        If oSalesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oSalesOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField9=@CustomField9"

                        If oSalesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oSalesOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField10=@CustomField10"

                        If oSalesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oSalesOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField11=@CustomField11"

                        If oSalesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oSalesOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField12=@CustomField12"

                        If oSalesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oSalesOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField13=@CustomField13"

                        If oSalesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oSalesOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlStr = sqlStr & ",CustomField14=@CustomField14"

                        If oSalesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oSalesOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' After CustomField15, the SET list holds every always-written column plus
                        ' the conditional ones that arrived filled. Only UserData can still be
                        ' added before the WHERE.
                        sqlStr = sqlStr & ",CustomField15=@CustomField15"

                        ' UserData is written only when non-empty, so an empty value never clears
                        ' the stored one.
                        If oSalesOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oSalesOrder.UserData)
                            sqlStr = sqlStr & ",UserData=@UserData"
                        End If

                        ' String.Replace swaps every occurrence, but the pattern can only appear
                        ' at the very start, because sqlStr receives nothing except fixed
                        ' fragments and parameter names. When TimeCreated was filled there is no
                        ' match, and the text is unchanged.
                        sqlStr = sqlStr.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        ' The WHERE clause is appended after every SET fragment. A field added to
                        ' the UPDATE below this block would land after the WHERE and make the
                        ' statement unparsable.
                        If oSalesOrder.TxnID <> "" Then
                            ' Parameters are matched by name, so adding @TxnID after all the SET
                            ' parameters works. Their order in the collection need not follow
                            ' their order in the text.
                            .Parameters.AddWithValue("@TxnID", oSalesOrder.TxnID)
                            sqlStr = sqlStr & " WHERE TxnID=@TxnID"
                        End If

                        ' The shared connection is assigned here, not opened. It must already be
                        ' open, or ExecuteNonQuery throws and the order goes to the Catch.
                        .Connection = oConnSQL
                        ' CommandType.Text is the default for a SqlCommand, so this line only
                        ' makes it explicit.
                        .CommandType = CommandType.Text
                        ' Worked example: with TimeCreated and TxnID filled, the text is "UPDATE
                        ' salesorder Set
                        ' TimeCreated=@TimeCreated,CustomerRef_ListID=@CustomerRef_ListID,..."
                        ' listing every always-written field, bound to NULL where empty, followed
                        ' by " WHERE TxnID=@TxnID".
                        .CommandText = sqlStr
                    End With

                    ' No transaction is attached to the command, so the statement takes effect as
                    ' soon as this returns. The parent row is therefore stored before any of its
                    ' child tables are rewritten.
                    commandSQL.ExecuteNonQuery()
                    ' Disposing the command leaves oConnSQL open, so the next order and the child
                    ' tables reuse the same connection.
                    commandSQL.Dispose()
                    ' Counts UPDATE statements issued, not rows changed. The result of
                    ' ExecuteNonQuery is not read, so an UPDATE that matches no row is still
                    ' counted.
                    gRowsUpdated += 1
                Else
                    ' CmdStr collects the column names and CmdStrValue the matching parameter
                    ' names. Both must receive their fragments in the same order, so the nth
                    ' column pairs with the nth value.
                    CmdStr = ""
                    CmdStrValue = ""
                    ' The opening "( " and the " )" added after the lists produce the spacing
                    ' shown in the worked example below.
                    sqlStr = "INSERT INTO salesorder ( "
                    ' A new command per INSERT, so no parameter from the COUNT query or from an
                    ' earlier order's statement stays bound.
                    commandSQL = New SqlClient.SqlCommand
                    'insert
                    With commandSQL
                        ' As on the UPDATE path, Clear on a brand-new command finds nothing to
                        ' remove.
                        .Parameters.Clear()
                        ' TxnID is the only column fragment without a leading comma. It must stay
                        ' first, and the INSERT parses only when TxnID is non-empty. Otherwise the
                        ' column and value lists would both begin with ",".
                        If oSalesOrder.TxnID <> "" Then
                            ' When the existence check is skipped, every order whose retval is 0
                            ' comes here, even if its TxnID is already stored. What happens then
                            ' depends on the table's constraints, and a rejected INSERT is logged
                            ' through the Catch.
                            .Parameters.AddWithValue("@TxnID", oSalesOrder.TxnID)
                            CmdStr = CmdStr & "TxnID"
                            CmdStrValue = CmdStrValue & "@TxnID"
                        End If

                        ' Empty fields are left out of the column list entirely. On INSERT they
                        ' get the column default, or NULL where the column has no default and
                        ' allows it, rather than an explicit NULL.
                        If oSalesOrder.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oSalesOrder.TimeCreated))
                            CmdStr = CmdStr & ",TimeCreated"
                            CmdStrValue = CmdStrValue & ",@TimeCreated"
                        End If

                        If oSalesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oSalesOrder.TimeModified))
                            CmdStr = CmdStr & ",TimeModified"
                            CmdStrValue = CmdStrValue & ",@TimeModified"
                        End If

                        ' EditSequence is bound as text on INSERT too. Empty means the column is
                        ' left out.
                        If oSalesOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oSalesOrder.EditSequence)
                            CmdStr = CmdStr & ",EditSequence"
                            CmdStrValue = CmdStrValue & ",@EditSequence"
                        End If

                        If oSalesOrder.TxnNumber <> "" Then
                            ' The same Integer.Parse rule as on UPDATE applies. "42" binds 42,
                            ' while "4.2" throws and skips the order with all its children.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oSalesOrder.TxnNumber))
                            CmdStr = CmdStr & ",TxnNumber"
                            CmdStrValue = CmdStrValue & ",@TxnNumber"
                        End If

                        If oSalesOrder.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oSalesOrder.CustomerRef_ListID)
                            CmdStr = CmdStr & ",CustomerRef_ListID"
                            CmdStrValue = CmdStrValue & ",@CustomerRef_ListID"
                        End If

                        ' Worked example: with ListID filled and FullName empty, the new row has
                        ' CustomerRef_ListID set and CustomerRef_FullName at its column default.
                        If oSalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oSalesOrder.CustomerRef_FullName)
                            CmdStr = CmdStr & ",CustomerRef_FullName"
                            CmdStrValue = CmdStrValue & ",@CustomerRef_FullName"
                        End If

                        If oSalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oSalesOrder.ClassRef_ListID)
                            CmdStr = CmdStr & ",ClassRef_ListID"
                            CmdStrValue = CmdStrValue & ",@ClassRef_ListID"
                        End If

                        If oSalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oSalesOrder.ClassRef_FullName)
                            CmdStr = CmdStr & ",ClassRef_FullName"
                            CmdStrValue = CmdStrValue & ",@ClassRef_FullName"
                        End If

                        ' The template reference pair is conditional here, so each side appears in
                        ' the column list only when it has text.
                        If oSalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oSalesOrder.TemplateRef_ListID)
                            CmdStr = CmdStr & ",TemplateRef_ListID"
                            CmdStrValue = CmdStrValue & ",@TemplateRef_ListID"
                        End If

                        If oSalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oSalesOrder.TemplateRef_FullName)
                            CmdStr = CmdStr & ",TemplateRef_FullName"
                            CmdStrValue = CmdStrValue & ",@TemplateRef_FullName"
                        End If

                        If oSalesOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oSalesOrder.TxnDate))
                            CmdStr = CmdStr & ",TxnDate"
                            CmdStrValue = CmdStrValue & ",@TxnDate"
                        End If

                        ' RefNumber is bound without trimming, so surrounding spaces reach the
                        ' column as received.
                        If oSalesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oSalesOrder.RefNumber)
                            CmdStr = CmdStr & ",RefNumber"
                            CmdStrValue = CmdStrValue & ",@RefNumber"
                        End If

                        ' Each address line is its own column. A bill-to address with three lines
                        ' lists Addr1 to Addr3 only, and Addr4 and Addr5 take their defaults.
                        If oSalesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oSalesOrder.BillAddress_Addr1)
                            CmdStr = CmdStr & ",BillAddress_Addr1"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Addr1"
                        End If

                        If oSalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oSalesOrder.BillAddress_Addr2)
                            CmdStr = CmdStr & ",BillAddress_Addr2"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Addr2"
                        End If

                        If oSalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oSalesOrder.BillAddress_Addr3)
                            CmdStr = CmdStr & ",BillAddress_Addr3"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Addr3"
                        End If

                        If oSalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oSalesOrder.BillAddress_Addr4)
                            CmdStr = CmdStr & ",BillAddress_Addr4"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Addr4"
                        End If

                        If oSalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oSalesOrder.BillAddress_Addr5)
                            CmdStr = CmdStr & ",BillAddress_Addr5"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Addr5"
                        End If

                        If oSalesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oSalesOrder.BillAddress_City)
                            CmdStr = CmdStr & ",BillAddress_City"
                            CmdStrValue = CmdStrValue & ",@BillAddress_City"
                        End If

                        If oSalesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oSalesOrder.BillAddress_State)
                            CmdStr = CmdStr & ",BillAddress_State"
                            CmdStrValue = CmdStrValue & ",@BillAddress_State"
                        End If

                        If oSalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oSalesOrder.BillAddress_PostalCode)
                            CmdStr = CmdStr & ",BillAddress_PostalCode"
                            CmdStrValue = CmdStrValue & ",@BillAddress_PostalCode"
                        End If

                        If oSalesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oSalesOrder.BillAddress_Country)
                            CmdStr = CmdStr & ",BillAddress_Country"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Country"
                        End If

                        If oSalesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oSalesOrder.BillAddress_Note)
                            CmdStr = CmdStr & ",BillAddress_Note"
                            CmdStrValue = CmdStrValue & ",@BillAddress_Note"
                        End If

                        ' The ship-to lines behave like the bill-to lines, each included only when
                        ' non-empty.
                        If oSalesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oSalesOrder.ShipAddress_Addr1)
                            CmdStr = CmdStr & ",ShipAddress_Addr1"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Addr1"
                        End If

                        If oSalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oSalesOrder.ShipAddress_Addr2)
                            CmdStr = CmdStr & ",ShipAddress_Addr2"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Addr2"
                        End If

                        If oSalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oSalesOrder.ShipAddress_Addr3)
                            CmdStr = CmdStr & ",ShipAddress_Addr3"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Addr3"
                        End If

                        If oSalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oSalesOrder.ShipAddress_Addr4)
                            CmdStr = CmdStr & ",ShipAddress_Addr4"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Addr4"
                        End If

                        If oSalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oSalesOrder.ShipAddress_Addr5)
                            CmdStr = CmdStr & ",ShipAddress_Addr5"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Addr5"
                        End If

                        If oSalesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oSalesOrder.ShipAddress_City)
                            CmdStr = CmdStr & ",ShipAddress_City"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_City"
                        End If

                        If oSalesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oSalesOrder.ShipAddress_State)
                            CmdStr = CmdStr & ",ShipAddress_State"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_State"
                        End If

                        If oSalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oSalesOrder.ShipAddress_PostalCode)
                            CmdStr = CmdStr & ",ShipAddress_PostalCode"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_PostalCode"
                        End If

                        If oSalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oSalesOrder.ShipAddress_Country)
                            CmdStr = CmdStr & ",ShipAddress_Country"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Country"
                        End If

                        If oSalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oSalesOrder.ShipAddress_Note)
                            CmdStr = CmdStr & ",ShipAddress_Note"
                            CmdStrValue = CmdStrValue & ",@ShipAddress_Note"
                        End If

                        ' PONumber is included only with a value, and stored as received.
                        If oSalesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oSalesOrder.PONumber)
                            CmdStr = CmdStr & ",PONumber"
                            CmdStrValue = CmdStrValue & ",@PONumber"
                        End If

                        ' The terms ListID and FullName are checked one at a time, so a new row
                        ' can hold either side alone.
                        If oSalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oSalesOrder.TermsRef_ListID)
                            CmdStr = CmdStr & ",TermsRef_ListID"
                            CmdStrValue = CmdStrValue & ",@TermsRef_ListID"
                        End If

                        If oSalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oSalesOrder.TermsRef_FullName)
                            CmdStr = CmdStr & ",TermsRef_FullName"
                            CmdStrValue = CmdStrValue & ",@TermsRef_FullName"
                        End If

                        ' Dates on INSERT are parsed the same way as on UPDATE. An empty DueDate
                        ' simply omits the column.
                        If oSalesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oSalesOrder.DueDate))
                            CmdStr = CmdStr & ",DueDate"
                            CmdStrValue = CmdStrValue & ",@DueDate"
                        End If

                        ' The sales rep reference is conditional on both paths, so the INSERT has
                        ' the same mixed-pair behaviour as the UPDATE.
                        If oSalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oSalesOrder.SalesRepRef_ListID)
                            CmdStr = CmdStr & ",SalesRepRef_ListID"
                            CmdStrValue = CmdStrValue & ",@SalesRepRef_ListID"
                        End If

                        If oSalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oSalesOrder.SalesRepRef_FullName)
                            CmdStr = CmdStr & ",SalesRepRef_FullName"
                            CmdStrValue = CmdStrValue & ",@SalesRepRef_FullName"
                        End If

                        ' FOB is omitted when empty on INSERT, whereas the UPDATE writes NULL for
                        ' it.
                        If oSalesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oSalesOrder.FOB)
                            CmdStr = CmdStr & ",FOB"
                            CmdStrValue = CmdStrValue & ",@FOB"
                        End If

                        If oSalesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oSalesOrder.ShipDate))
                            CmdStr = CmdStr & ",ShipDate"
                            CmdStrValue = CmdStrValue & ",@ShipDate"
                        End If

                        ' The ship method ListID and FullName are independent conditionals here.
                        If oSalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oSalesOrder.ShipMethodRef_ListID)
                            CmdStr = CmdStr & ",ShipMethodRef_ListID"
                            CmdStrValue = CmdStrValue & ",@ShipMethodRef_ListID"
                        End If

                        If oSalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oSalesOrder.ShipMethodRef_FullName)
                            CmdStr = CmdStr & ",ShipMethodRef_FullName"
                            CmdStrValue = CmdStrValue & ",@ShipMethodRef_FullName"
                        End If

                        ' Subtotal uses Convert.ToDecimal with the current culture, so the same
                        ' text can parse to different amounts under different cultures.
                        If oSalesOrder.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oSalesOrder.Subtotal))
                            CmdStr = CmdStr & ",Subtotal"
                            CmdStrValue = CmdStrValue & ",@Subtotal"
                        End If

                        ' The item sales tax reference is optional on INSERT. Only the UPDATE
                        ' always writes it.
                        If oSalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oSalesOrder.ItemSalesTaxRef_ListID)
                            CmdStr = CmdStr & ",ItemSalesTaxRef_ListID"
                            CmdStrValue = CmdStrValue & ",@ItemSalesTaxRef_ListID"
                        End If

                        If oSalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oSalesOrder.ItemSalesTaxRef_FullName)
                            CmdStr = CmdStr & ",ItemSalesTaxRef_FullName"
                            CmdStrValue = CmdStrValue & ",@ItemSalesTaxRef_FullName"
                        End If

                        ' SalesTaxPercentage is stored as parsed, so "8" becomes 8 with no
                        ' scaling.
                        If oSalesOrder.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oSalesOrder.SalesTaxPercentage))
                            CmdStr = CmdStr & ",SalesTaxPercentage"
                            CmdStrValue = CmdStrValue & ",@SalesTaxPercentage"
                        End If

                        If oSalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oSalesOrder.SalesTaxTotal))
                            CmdStr = CmdStr & ",SalesTaxTotal"
                            CmdStrValue = CmdStrValue & ",@SalesTaxTotal"
                        End If

                        ' Worked example: under en-US, a TotalAmount of "250" binds 250 and adds
                        ' the TotalAmount column and @TotalAmount placeholder to the two lists.
                        If oSalesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesOrder.TotalAmount))
                            CmdStr = CmdStr & ",TotalAmount"
                            CmdStrValue = CmdStrValue & ",@TotalAmount"
                        End If

                        ' The currency fields on INSERT match the UPDATE: each is included only
                        ' when filled.
                        If oSalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oSalesOrder.CurrencyRef_ListID)
                            CmdStr = CmdStr & ",CurrencyRef_ListID"
                            CmdStrValue = CmdStrValue & ",@CurrencyRef_ListID"
                        End If

                        If oSalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oSalesOrder.CurrencyRef_FullName)
                            CmdStr = CmdStr & ",CurrencyRef_FullName"
                            CmdStrValue = CmdStrValue & ",@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate text such as "0.9" binds 0.9 under en-US. Empty leaves the
                        ' column out.
                        If oSalesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oSalesOrder.ExchangeRate))
                            CmdStr = CmdStr & ",ExchangeRate"
                            CmdStrValue = CmdStrValue & ",@ExchangeRate"
                        End If

                        If oSalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesOrder.TotalAmountInHomeCurrency))
                            CmdStr = CmdStr & ",TotalAmountInHomeCurrency"
                            CmdStrValue = CmdStrValue & ",@TotalAmountInHomeCurrency"
                        End If

                        ' The booleans use Convert.ToBoolean, so only "True" or "False" text, in
                        ' any case, is accepted. Empty omits the column.
                        If oSalesOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(oSalesOrder.IsManuallyClosed))
                            CmdStr = CmdStr & ",IsManuallyClosed"
                            CmdStrValue = CmdStrValue & ",@IsManuallyClosed"
                        End If

                        If oSalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(oSalesOrder.IsFullyInvoiced))
                            CmdStr = CmdStr & ",IsFullyInvoiced"
                            CmdStrValue = CmdStrValue & ",@IsFullyInvoiced"
                        End If

                        ' On INSERT the memo is omitted when empty, whereas on UPDATE an empty
                        ' memo is written as NULL.
                        If oSalesOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", oSalesOrder.Memo)
                            ' The bracketed [Memo] column must line up with @FooMemo in the same
                            ' position of the value list, which these paired lines keep.
                            CmdStr = CmdStr & ",[Memo]"
                            CmdStrValue = CmdStrValue & ",@FooMemo"
                        End If

                        ' The customer message reference is a pair of independent conditionals on
                        ' INSERT.
                        If oSalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oSalesOrder.CustomerMsgRef_ListID)
                            CmdStr = CmdStr & ",CustomerMsgRef_ListID"
                            CmdStrValue = CmdStrValue & ",@CustomerMsgRef_ListID"
                        End If

                        If oSalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oSalesOrder.CustomerMsgRef_FullName)
                            CmdStr = CmdStr & ",CustomerMsgRef_FullName"
                            CmdStrValue = CmdStrValue & ",@CustomerMsgRef_FullName"
                        End If

                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded each enter the lists only
                        ' when they have text.
                        If oSalesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oSalesOrder.IsToBePrinted))
                            CmdStr = CmdStr & ",IsToBePrinted"
                            CmdStrValue = CmdStrValue & ",@IsToBePrinted"
                        End If

                        If oSalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oSalesOrder.IsToBeEmailed))
                            CmdStr = CmdStr & ",IsToBeEmailed"
                            CmdStrValue = CmdStrValue & ",@IsToBeEmailed"
                        End If

                        If oSalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oSalesOrder.IsTaxIncluded))
                            CmdStr = CmdStr & ",IsTaxIncluded"
                            CmdStrValue = CmdStrValue & ",@IsTaxIncluded"
                        End If

                        ' The customer sales tax code is conditional on both paths.
                        If oSalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oSalesOrder.CustSalesTaxCodeRef_ListID)
                            CmdStr = CmdStr & ",CustSalesTaxCodeRef_ListID"
                            CmdStrValue = CmdStrValue & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If oSalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oSalesOrder.CustSalesTaxCodeRef_FullName)
                            CmdStr = CmdStr & ",CustSalesTaxCodeRef_FullName"
                            CmdStrValue = CmdStrValue & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is included only when non-empty on INSERT. The UPDATE path writes
                        ' NULL for it instead.
                        If oSalesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oSalesOrder.Other)
                            CmdStr = CmdStr & ",Other"
                            CmdStrValue = CmdStrValue & ",@Other"
                        End If

                        If oSalesOrder.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as text here too, and any conversion to the
                            ' column's type happens on the server.
                            .Parameters.AddWithValue("@ExternalGUID", oSalesOrder.ExternalGUID)
                            CmdStr = CmdStr & ",ExternalGUID"
                            CmdStrValue = CmdStrValue & ",@ExternalGUID"
                        End If

                        ' On INSERT, only the custom fields are always listed, bound to NULL when
                        ' empty, so the column list always holds at least these fifteen names.
                        If oSalesOrder.CustomField1 <> "" Then
                            ' An empty custom field binds DBNull.Value, which SqlClient sends as
                            ' an explicit NULL, so the column gets NULL rather than its default.
                            .Parameters.AddWithValue("@CustomField1", oSalesOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The fragment sits outside the If, so both lists gain this column on
                        ' either branch and keep the same length.
                        CmdStr = CmdStr & ",CustomField1"
                        CmdStrValue = CmdStrValue & ",@CustomField1"

                        If oSalesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oSalesOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField2"
                        CmdStrValue = CmdStrValue & ",@CustomField2"

                        If oSalesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oSalesOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField3"
                        CmdStrValue = CmdStrValue & ",@CustomField3"

                        If oSalesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oSalesOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField4"
                        CmdStrValue = CmdStrValue & ",@CustomField4"

                        If oSalesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oSalesOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField5"
                        CmdStrValue = CmdStrValue & ",@CustomField5"

                        If oSalesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oSalesOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField6"
                        CmdStrValue = CmdStrValue & ",@CustomField6"

                        If oSalesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oSalesOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField7"
                        CmdStrValue = CmdStrValue & ",@CustomField7"

                        If oSalesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oSalesOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField8"
                        CmdStrValue = CmdStrValue & ",@CustomField8"

                        If oSalesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oSalesOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField9"
                        CmdStrValue = CmdStrValue & ",@CustomField9"

                        If oSalesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oSalesOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField10"
                        CmdStrValue = CmdStrValue & ",@CustomField10"

                        If oSalesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oSalesOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField11"
                        CmdStrValue = CmdStrValue & ",@CustomField11"

                        If oSalesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oSalesOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField12"
                        CmdStrValue = CmdStrValue & ",@CustomField12"

                        If oSalesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oSalesOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField13"
                        CmdStrValue = CmdStrValue & ",@CustomField13"

                        If oSalesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oSalesOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField14"
                        CmdStrValue = CmdStrValue & ",@CustomField14"

                        If oSalesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oSalesOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        CmdStr = CmdStr & ",CustomField15"
                        ' After CustomField15 the lists hold the filled optional fields followed
                        ' by the fifteen custom columns. Only UserData can still come after them.
                        CmdStrValue = CmdStrValue & ",@CustomField15"

                        ' UserData is the last optional column, so it appears at the very end of
                        ' both lists when present.
                        If oSalesOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oSalesOrder.UserData)
                            CmdStr = CmdStr & ",UserData"
                            CmdStrValue = CmdStrValue & ",@UserData"
                        End If

                        ' Worked example: with TxnID, TimeCreated and RefNumber filled, the text
                        ' is "INSERT INTO salesorder (
                        ' TxnID,TimeCreated,RefNumber,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TimeCreated,@RefNumber,@CustomField1,...,@CustomField15 )".
                        sqlStr = sqlStr & CmdStr & " ) VALUES ( " & CmdStrValue & " )"

                        ' The shared connection must already be open, as on the UPDATE path.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' CommandText is the finished INSERT, and the same text stays in sqlStr
                        ' for the Catch to log if execution fails.
                        .CommandText = sqlStr
                    End With
                    ' As with the UPDATE, there is no transaction, so the new parent row is
                    ' committed before any of its child tables are written.
                    commandSQL.ExecuteNonQuery()
                    ' Disposing leaves the shared connection open for the child tables that
                    ' follow.
                    commandSQL.Dispose()
                    ' Counted only after ExecuteNonQuery returns. An INSERT that throws, for
                    ' example on a constraint, is logged and not counted.
                    gRowsAdded += 1
                End If
                ' Raised only after a successful parent write. A failed order never advances the
                ' figure, so the final count can stay below gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only after the parent row has been written. The three lists
                ' must not be Nothing: a NullReferenceException here lands in the Catch after the
                ' row was already written and counted, and that order's child tables are then
                ' skipped. Worked example: order A has 3 linked transactions, so totalLinkedTxn
                ' becomes 3, progress runs 1/3 to 3/3, and the count goes back to 0. If A's block
                ' had failed partway, the 3 would remain, and order B with 2 would then report
                ' against 5.
                totalLinkedTxn += oSalesOrder.linkedTxnList.Count
                ' Worked example: an order with 4 direct lines and 2 groups of 3 lines each adds 4
                ' here and 2 on the next line. The 6 nested lines count nowhere.
                totalSalesOrderLineRet += oSalesOrder.salesOrderLineRetList.Count
                ' Each group adds 1 to this total, however many lines it holds.
                totalSalesOrderLineGroupRet += oSalesOrder.salesOrderLineGroupRetList.Count
            Catch ex As Exception
                ' sqlStr is "" when the COUNT query failed. It holds partial text when a
                ' conversion threw while the statement was being built, and the full statement
                ' when execution failed. A Nothing TxnID concatenates as empty text.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesOrder.TxnID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                ' Every Catch in this method passes the same step label, so this entry alone
                ' cannot tell a parent failure from a child failure. The log line before it
                ' carries the TxnID and the statement text.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                ' Skips every child table for this order, so the child rows already stored for it
                ' stay exactly as they were before this run.
                Continue For
            End Try

            ' Child tables are rewritten only when this flag is set. Otherwise only the parent row
            ' is touched, and the running totals above keep growing unused.
            If gSupportSubTablesPopulate Then
                '-- LinkedTxnTxnID
                If oSalesOrder.linkedTxnList.Count > 0 Then
                    ' Each child table is replaced only when the order's new list has at least one
                    ' entry. With an empty list no delete is issued, so rows stored earlier for
                    ' this order remain in the table. The delete and the inserts below run with no
                    ' transaction around them, so a failure after the delete leaves only the rows
                    ' inserted before the failing one.
                    Try
                        'stop processing if user stops
                        If gCancel Then
                            ' Checked before this table's delete, so cancelling here leaves this
                            ' table untouched for the order. The parent row and any child table
                            ' already rewritten for the order stay as written.
                            RaiseEvent CancelEvent()
                            ' This exit skips the closing ChildTableEvent("") and every later
                            ' order, and raises no further RecordEvent or ChildRecordEvent.
                            Exit Sub
                        End If

                        'delete child records
                        DeleteChildRecordFromDB("linkedtxnret", oSalesOrder.TxnID)

                        ' The table name is raised before its rows, and "" is raised once they are
                        ' all done. When the block throws, the "" call is skipped.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' Raised once per order for this table, before the first row is inserted.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' RecCounter is declared inside the block, so it starts at 0 for each
                        ' order's linked transactions.
                        Dim RecCounter As Long = 0

                        'populate line table
                        For Each oLinkedTxn As LinkedTxn In oSalesOrder.linkedTxnList

                            ' RecCounter starts again at 0 for each table of each order. The total
                            ' sent with it is the running count, so the pair matches only when the
                            ' previous order reset that count.
                            RecCounter += 1
                            ' CInt throws OverflowException if either value exceeds
                            ' Integer.MaxValue. That exception ends the table's block through the
                            ' Catch.
                            RaiseEvent ChildRecordEvent(CInt(RecCounter), CInt(totalLinkedTxn))

                            ' Both lists are emptied for every linked row, so nothing from the
                            ' parent INSERT or from the previous row carries over.
                            CmdStr = ""
                            CmdStrValue = ""
                            ' This text is the row's statement prefix, and the Catch logs it even
                            ' when only the prefix has been built.
                            sqlStr = "INSERT INTO linkedtxnret ( "
                            ' A new command for each row, so parameters bound for one row never
                            ' carry into the next.
                            commandSQL = New SqlClient.SqlCommand
                            'insert
                            With commandSQL
                                ' Clear on a brand-new command finds nothing to remove. Each row
                                ' binds its own set of parameters.
                                .Parameters.Clear()
                                ' Same column-list rules as the parent INSERT: TxnID has no
                                ' leading comma and must be non-empty, and every other field is
                                ' left out when empty. The value comes from the LinkedTxn object,
                                ' not from oSalesOrder.
                                If oLinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", oLinkedTxn.TxnID)
                                    CmdStr = CmdStr & "TxnID"
                                    CmdStrValue = CmdStrValue & "@TxnID"
                                End If

                                ' TxnType is bound as received text, with no check against a list
                                ' of known types.
                                If oLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", oLinkedTxn.TxnType)
                                    CmdStr = CmdStr & ",TxnType"
                                    CmdStrValue = CmdStrValue & ",@TxnType"
                                End If

                                If oLinkedTxn.TxnDate <> "" Then
                                    ' The linked transaction date is parsed like the parent dates.
                                    ' Unreadable text throws here and ends the linked-transaction
                                    ' block for this order.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oLinkedTxn.TxnDate))
                                    CmdStr = CmdStr & ",TxnDate"
                                    CmdStrValue = CmdStrValue & ",@TxnDate"
                                End If

                                If oLinkedTxn.RefNumber <> "" Then
                                    ' RefNumber here belongs to the linked transaction, not to the
                                    ' order, and is included only when non-empty.
                                    .Parameters.AddWithValue("@RefNumber", oLinkedTxn.RefNumber)
                                    CmdStr = CmdStr & ",RefNumber"
                                    CmdStrValue = CmdStrValue & ",@RefNumber"
                                End If

                                If oLinkedTxn.LinkType <> "" Then
                                    ' LinkType is plain text and included only when filled.
                                    .Parameters.AddWithValue("@LinkType", oLinkedTxn.LinkType)
                                    CmdStr = CmdStr & ",LinkType"
                                    CmdStrValue = CmdStrValue & ",@LinkType"
                                End If

                                If oLinkedTxn.Amount <> "" Then
                                    ' Worked example: under en-US, an Amount of "-12.50" parses to
                                    ' -12.50. The sign is kept, and the value is bound as a
                                    ' decimal.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oLinkedTxn.Amount))
                                    CmdStr = CmdStr & ",Amount"
                                    CmdStrValue = CmdStrValue & ",@Amount"
                                End If

                                If oLinkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY enters the row only with a value. A linked row
                                    ' built without it is stored with the column at its default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oLinkedTxn.PARENT_IDKEY)
                                    CmdStr = CmdStr & ",PARENT_IDKEY"
                                    CmdStrValue = CmdStrValue & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number. Any other value, including
                                ' 0, is written.
                                If oLinkedTxn.SeqNum <> -1 Then
                                    ' Sent as text through ToString, so AddWithValue binds a
                                    ' string parameter and SQL Server converts it to the column
                                    ' type on insert. A value the column cannot hold fails there
                                    ' and ends the table's block.
                                    .Parameters.AddWithValue("@SeqNum", oLinkedTxn.SeqNum.ToString)
                                    ' SeqNum is the last optional column, so when present it
                                    ' closes both lists.
                                    CmdStr = CmdStr & ",SeqNum"
                                    CmdStrValue = CmdStrValue & ",@SeqNum"
                                End If

                                ' Worked example: a linked transaction with TxnID, TxnType and
                                ' Amount filled gives "INSERT INTO linkedtxnret (
                                ' TxnID,TxnType,Amount ) VALUES ( @TxnID,@TxnType,@Amount )". No
                                ' column here is always listed.
                                sqlStr = sqlStr & CmdStr & " ) VALUES ( " & CmdStrValue & " )"

                                ' The linked rows use the same shared connection as the parent
                                ' statement.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            ' Each row is its own statement. If one throws, the rows before it
                            ' stay inserted, the rest of this table is skipped for the order, and
                            ' the next child table is still processed.
                            commandSQL.ExecuteNonQuery()
                            ' The command for each row is disposed right after it runs, while the
                            ' connection stays open for the next row.
                            commandSQL.Dispose()
                        Next

                        ' This empty table name is raised only after every linked row went in.
                        ' After a failure, the last table name raised stays the latest one.
                        RaiseEvent ChildTableEvent("")
                        ' Reset only when the whole table was written without an exception. After
                        ' a failure, the count carries into the next order's total, as in the
                        ' example where the totals are added.
                        totalLinkedTxn = 0
                    Catch ex As Exception
                        ' The log line holds the order's TxnID and the last statement text. The
                        ' order's next child table is still attempted.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesOrder.TxnID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        ' The same step label as the parent Catch. The log line holds the linked
                        ' transaction's statement text, not the parent's.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If

                '-- SalesOrderLine
                If oSalesOrder.salesOrderLineRetList.Count > 0 Then
                    ' Same delete-then-insert pattern as the linked transactions. The delete is
                    ' issued only when there is at least one new line, and if it throws, no lines
                    ' of this order are inserted.
                    Try
                        'stop processing if user stops
                        If gCancel Then
                            ' Same cancel rule as for the linked transactions: this table's delete
                            ' has not run yet, so its stored rows stay as they are.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The delete is keyed by the order's TxnID. It runs once per order, before
                        ' any of that order's direct lines are inserted.
                        DeleteChildRecordFromDB("salesorderlineret", oSalesOrder.TxnID)

                        ' A listener receives the table name first, then one ChildRecordEvent per
                        ' direct line, then "" when all have been written.
                        RaiseEvent ChildTableEvent("SalesOrderLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")

                        ' RecCounter starts again at 0 for this table, separate from the counter
                        ' used for the linked transactions.
                        Dim RecCounter As Long = 0

                        'populate line table
                        For Each oSalesOrderLineRet As SalesOrderLineRet In oSalesOrder.salesOrderLineRetList

                            RecCounter += 1
                            ' Worked example: when the previous order reset the count, an order
                            ' with 3 direct lines raises 1/3, 2/3 and 3/3. After an earlier
                            ' failure with 2 lines left uncleared, the same order would raise 1/5
                            ' to 3/5.
                            RaiseEvent ChildRecordEvent(CInt(RecCounter), CInt(totalSalesOrderLineRet))

                            CmdStr = ""
                            CmdStrValue = ""
                            ' Each direct line gets its own INSERT into salesorderlineret, the
                            ' same table that later receives lines nested in groups.
                            sqlStr = "INSERT INTO salesorderlineret ( "
                            commandSQL = New SqlClient.SqlCommand
                            'insert
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID leads the column list with no comma and must be
                                ' non-empty for the INSERT to parse.
                                If oSalesOrderLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is bound as text and leads both lists. It comes
                                    ' first so that every later fragment can start with a comma.
                                    .Parameters.AddWithValue("@TxnLineID", oSalesOrderLineRet.TxnLineID)
                                    CmdStr = CmdStr & "TxnLineID"
                                    CmdStrValue = CmdStrValue & "@TxnLineID"
                                End If

                                If oSalesOrderLineRet.ItemRef_ListID <> "" Then
                                    ' PopulateBlock and RefreshFromQB collect this same property
                                    ' into gTxnLineItemIDKEY, but they read only direct lines, not
                                    ' lines nested in groups.
                                    .Parameters.AddWithValue("@ItemRef_ListID", oSalesOrderLineRet.ItemRef_ListID)
                                    CmdStr = CmdStr & ",ItemRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@ItemRef_ListID"
                                End If

                                If oSalesOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oSalesOrderLineRet.ItemRef_FullName)
                                    CmdStr = CmdStr & ",ItemRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@ItemRef_FullName"
                                End If

                                If oSalesOrderLineRet.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the column name must stay in
                                    ' brackets. The parameter name @FooDesc differs from the
                                    ' column and must match between this call and the value list.
                                    .Parameters.AddWithValue("@FooDesc", oSalesOrderLineRet.Desc)
                                    CmdStr = CmdStr & ",[Desc]"
                                    CmdStrValue = CmdStrValue & ",@FooDesc"
                                End If

                                If oSalesOrderLineRet.Quantity <> "" Then
                                    ' Quantity uses Convert.ToDecimal, so fractional quantities
                                    ' such as "2.5" keep their fraction under en-US.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oSalesOrderLineRet.Quantity))
                                    CmdStr = CmdStr & ",Quantity"
                                    CmdStrValue = CmdStrValue & ",@Quantity"
                                End If

                                If oSalesOrderLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as received text and included only
                                    ' when filled.
                                    .Parameters.AddWithValue("@UnitOfMeasure", oSalesOrderLineRet.UnitOfMeasure)
                                    CmdStr = CmdStr & ",UnitOfMeasure"
                                    CmdStrValue = CmdStrValue & ",@UnitOfMeasure"
                                End If

                                If oSalesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit-of-measure set reference is a pair of
                                    ' independent conditionals.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oSalesOrderLineRet.OverrideUOMSetRef_ListID)
                                    CmdStr = CmdStr & ",OverrideUOMSetRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@OverrideUOMSetRef_ListID"
                                End If

                                If oSalesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oSalesOrderLineRet.OverrideUOMSetRef_FullName)
                                    CmdStr = CmdStr & ",OverrideUOMSetRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@OverrideUOMSetRef_FullName"
                                End If

                                If oSalesOrderLineRet.Rate <> "" Then
                                    ' Rate and RatePercent are parsed separately. A line can carry
                                    ' either, both or neither, and each is included only when
                                    ' non-empty.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oSalesOrderLineRet.Rate))
                                    CmdStr = CmdStr & ",Rate"
                                    CmdStrValue = CmdStrValue & ",@Rate"
                                End If

                                If oSalesOrderLineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oSalesOrderLineRet.RatePercent))
                                    CmdStr = CmdStr & ",RatePercent"
                                    CmdStrValue = CmdStrValue & ",@RatePercent"
                                End If

                                If oSalesOrderLineRet.ClassRef_ListID <> "" Then
                                    ' The line's class reference is independent of the parent
                                    ' order's class reference.
                                    .Parameters.AddWithValue("@ClassRef_ListID", oSalesOrderLineRet.ClassRef_ListID)
                                    CmdStr = CmdStr & ",ClassRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@ClassRef_ListID"
                                End If

                                If oSalesOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oSalesOrderLineRet.ClassRef_FullName)
                                    CmdStr = CmdStr & ",ClassRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@ClassRef_FullName"
                                End If

                                If oSalesOrderLineRet.Amount <> "" Then
                                    ' Worked example: under en-US, an Amount of "99.95" binds
                                    ' 99.95. The amount is stored as parsed and is not checked
                                    ' against Quantity and Rate.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oSalesOrderLineRet.Amount))
                                    CmdStr = CmdStr & ",Amount"
                                    CmdStrValue = CmdStrValue & ",@Amount"
                                End If

                                If oSalesOrderLineRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location references are four
                                    ' independent conditionals.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", oSalesOrderLineRet.InvSiteRef_ListID)
                                    CmdStr = CmdStr & ",InvSiteRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@InvSiteRef_ListID"
                                End If

                                If oSalesOrderLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", oSalesOrderLineRet.InvSiteRef_FullName)
                                    CmdStr = CmdStr & ",InvSiteRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@InvSiteRef_FullName"
                                End If

                                If oSalesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", oSalesOrderLineRet.InvSiteLocRef_ListID)
                                    CmdStr = CmdStr & ",InvSiteLocRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@InvSiteLocRef_ListID"
                                End If

                                If oSalesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", oSalesOrderLineRet.InvSiteLocRef_FullName)
                                    CmdStr = CmdStr & ",InvSiteLocRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@InvSiteLocRef_FullName"
                                End If

                                If oSalesOrderLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are stored as received text, each
                                    ' only when filled.
                                    .Parameters.AddWithValue("@SerialNumber", oSalesOrderLineRet.SerialNumber)
                                    CmdStr = CmdStr & ",SerialNumber"
                                    CmdStrValue = CmdStrValue & ",@SerialNumber"
                                End If

                                If oSalesOrderLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", oSalesOrderLineRet.LotNumber)
                                    CmdStr = CmdStr & ",LotNumber"
                                    CmdStrValue = CmdStrValue & ",@LotNumber"
                                End If

                                If oSalesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code pair is conditional, like the
                                    ' other references on child rows.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oSalesOrderLineRet.SalesTaxCodeRef_ListID)
                                    CmdStr = CmdStr & ",SalesTaxCodeRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@SalesTaxCodeRef_ListID"
                                End If

                                If oSalesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oSalesOrderLineRet.SalesTaxCodeRef_FullName)
                                    CmdStr = CmdStr & ",SalesTaxCodeRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' Invoiced is parsed as a decimal, not a boolean, so text such as
                                ' "true" throws and ends this order's line block.
                                If oSalesOrderLineRet.Invoiced <> "" Then
                                    ' Worked example: under en-US, "3" binds 3 and "1.5" binds
                                    ' 1.5. Text that is not a number throws before this line's
                                    ' INSERT runs.
                                    .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(oSalesOrderLineRet.Invoiced))
                                    CmdStr = CmdStr & ",Invoiced"
                                    CmdStrValue = CmdStrValue & ",@Invoiced"
                                End If

                                If oSalesOrderLineRet.IsManuallyClosed <> "" Then
                                    ' IsManuallyClosed on a line follows the same
                                    ' Convert.ToBoolean rule as on the parent.
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(oSalesOrderLineRet.IsManuallyClosed))
                                    CmdStr = CmdStr & ",IsManuallyClosed"
                                    CmdStrValue = CmdStrValue & ",@IsManuallyClosed"
                                End If

                                If oSalesOrderLineRet.Other1 <> "" Then
                                    ' Other1 and Other2 are plain text, each included only when
                                    ' non-empty.
                                    .Parameters.AddWithValue("@Other1", oSalesOrderLineRet.Other1)
                                    CmdStr = CmdStr & ",Other1"
                                    CmdStrValue = CmdStrValue & ",@Other1"
                                End If

                                If oSalesOrderLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", oSalesOrderLineRet.Other2)
                                    CmdStr = CmdStr & ",Other2"
                                    CmdStrValue = CmdStrValue & ",@Other2"
                                End If

                                ' As on the parent, the custom fields are always listed and bound
                                ' to NULL when empty. Every line INSERT therefore has at least
                                ' these fifteen columns.
                                If oSalesOrderLineRet.CustomField1 <> "" Then
                                    ' As on the parent INSERT, empty custom fields bind
                                    ' DBNull.Value, so the column gets NULL, not its default.
                                    .Parameters.AddWithValue("@CustomField1", oSalesOrderLineRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Appended outside the If, so both lists stay the same length
                                ' whichever branch ran.
                                CmdStr = CmdStr & ",CustomField1"
                                CmdStrValue = CmdStrValue & ",@CustomField1"

                                If oSalesOrderLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oSalesOrderLineRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField2"
                                CmdStrValue = CmdStrValue & ",@CustomField2"

                                If oSalesOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oSalesOrderLineRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField3"
                                CmdStrValue = CmdStrValue & ",@CustomField3"

                                If oSalesOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oSalesOrderLineRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField4"
                                CmdStrValue = CmdStrValue & ",@CustomField4"

                                If oSalesOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oSalesOrderLineRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField5"
                                CmdStrValue = CmdStrValue & ",@CustomField5"

                                If oSalesOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oSalesOrderLineRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField6"
                                CmdStrValue = CmdStrValue & ",@CustomField6"

                                If oSalesOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oSalesOrderLineRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField7"
                                CmdStrValue = CmdStrValue & ",@CustomField7"

                                If oSalesOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oSalesOrderLineRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField8"
                                CmdStrValue = CmdStrValue & ",@CustomField8"

                                If oSalesOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oSalesOrderLineRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField9"
                                CmdStrValue = CmdStrValue & ",@CustomField9"

                                If oSalesOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oSalesOrderLineRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField10"
                                CmdStrValue = CmdStrValue & ",@CustomField10"

                                If oSalesOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oSalesOrderLineRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField11"
                                CmdStrValue = CmdStrValue & ",@CustomField11"

                                If oSalesOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oSalesOrderLineRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField12"
                                CmdStrValue = CmdStrValue & ",@CustomField12"

                                If oSalesOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oSalesOrderLineRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField13"
                                CmdStrValue = CmdStrValue & ",@CustomField13"

                                If oSalesOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oSalesOrderLineRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField14"
                                CmdStrValue = CmdStrValue & ",@CustomField14"

                                If oSalesOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oSalesOrderLineRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField15"
                                ' After the custom fields, only the two parent keys and SeqNum can
                                ' still be added.
                                CmdStrValue = CmdStrValue & ",@CustomField15"

                                If oSalesOrderLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is included only with a value.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oSalesOrderLineRet.PARENT_IDKEY)
                                    CmdStr = CmdStr & ",PARENT_IDKEY"
                                    CmdStrValue = CmdStrValue & ",@PARENT_IDKEY"
                                End If

                                If oSalesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is included only when non-empty.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oSalesOrderLineRet.GroupPARENT_IDKEY)
                                    CmdStr = CmdStr & ",GroupPARENT_IDKEY"
                                    CmdStrValue = CmdStrValue & ",@GroupPARENT_IDKEY"
                                End If

                                If oSalesOrderLineRet.SeqNum <> -1 Then
                                    ' SeqNum is bound as text, and any conversion to the column
                                    ' type happens on the server.
                                    .Parameters.AddWithValue("@SeqNum", oSalesOrderLineRet.SeqNum.ToString)
                                    CmdStr = CmdStr & ",SeqNum"
                                    CmdStrValue = CmdStrValue & ",@SeqNum"
                                End If

                                ' The column list and value list are joined here in the same order
                                ' they were built. Nested lines further down use the identical
                                ' layout.
                                sqlStr = sqlStr & CmdStr & " ) VALUES ( " & CmdStrValue & " )"

                                ' The line INSERT runs on the same shared connection as everything
                                ' else in this method.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                ' The full statement is also left in sqlStr, which the Catch logs
                                ' if this line's INSERT fails.
                                .CommandText = sqlStr
                            End With
                            ' Each line commits on its own. A failure on the fourth line leaves
                            ' the first three inserted, and the rest are skipped.
                            commandSQL.ExecuteNonQuery()
                            ' The command is disposed after each line, and the shared connection
                            ' stays open.
                            commandSQL.Dispose()
                        Next

                        ' Raised only after every direct line of the order was inserted.
                        RaiseEvent ChildTableEvent("")
                        ' Reset only when all direct lines were inserted. After a failure, the
                        ' count adds to the next order's total.
                        totalSalesOrderLineRet = 0
                    Catch ex As Exception
                        ' The statement text logged here belongs to the line that failed, or to
                        ' the prefix being built when a conversion threw.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesOrder.TxnID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        ' The same step label as the other Catches, so the log line above is what
                        ' identifies the failing line.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If


                '-- SalesOrderLineGroup
                If oSalesOrder.salesOrderLineGroupRetList.Count > 0 Then
                    ' Groups are written after the direct lines. For each group, the group row
                    ' goes in first, and then its own lines are deleted and re-inserted. A failure
                    ' anywhere in one group ends this whole block, so all later groups of the
                    ' order and their lines are skipped.
                    Try
                        'stop processing if user stops
                        If gCancel Then
                            ' Checked once before the groups. No later cancel check runs while the
                            ' groups and their nested lines are written.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This delete is keyed by the order's TxnID. The lines inside each group
                        ' are removed separately, once per group, by the group's TxnLineID.
                        DeleteChildRecordFromDB("salesorderlinegroupret", oSalesOrder.TxnID)

                        ' Only this one table name is raised for the whole group block, even
                        ' though nested lines go into salesorderlineret.
                        RaiseEvent ChildTableEvent("SalesOrderLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")

                        ' RecCounter counts groups in this block, starting again at 0 for each
                        ' order.
                        Dim RecCounter As Long = 0

                        ' Progress counts groups only. Lines inside a group raise no
                        ' ChildRecordEvent and are not part of totalSalesOrderLineGroupRet.
                        For Each oSalesOrderLineGroupRet As SalesOrderLineGroupRet In oSalesOrder.salesOrderLineGroupRetList
                            ' Incremented once per group, before the group row is inserted.
                            RecCounter += 1
                            ' The total here is the running group count, not lines, so nested
                            ' lines do not move this figure.
                            RaiseEvent ChildRecordEvent(CInt(RecCounter), CInt(totalSalesOrderLineGroupRet))

                            CmdStr = ""
                            CmdStrValue = ""
                            ' Each group gets its own INSERT into salesorderlinegroupret, before
                            ' any of its lines.
                            sqlStr = "INSERT INTO salesorderlinegroupret ( "
                            commandSQL = New SqlClient.SqlCommand
                            'insert
                            With commandSQL
                                .Parameters.Clear()
                                ' The group's TxnLineID leads both lists. It is also the key used
                                ' below to remove the group's stored lines.
                                If oSalesOrderLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", oSalesOrderLineGroupRet.TxnLineID)
                                    CmdStr = CmdStr & "TxnLineID"
                                    CmdStrValue = CmdStrValue & "@TxnLineID"
                                End If

                                If oSalesOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference is included only when filled.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", oSalesOrderLineGroupRet.ItemGroupRef_ListID)
                                    CmdStr = CmdStr & ",ItemGroupRef_ListID"
                                    CmdStrValue = CmdStrValue & ",@ItemGroupRef_ListID"
                                End If

                                If oSalesOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", oSalesOrderLineGroupRet.ItemGroupRef_FullName)
                                    CmdStr = CmdStr & ",ItemGroupRef_FullName"
                                    CmdStrValue = CmdStrValue & ",@ItemGroupRef_FullName"
                                End If

                                If oSalesOrderLineGroupRet.Desc <> "" Then
                                    ' The group description uses the same bracketed [Desc] column
                                    ' and @FooDesc placeholder as the line INSERTs.
                                    .Parameters.AddWithValue("@FooDesc", oSalesOrderLineGroupRet.Desc)
                                    CmdStr = CmdStr & ",[Desc]"
                                    CmdStrValue = CmdStrValue & ",@FooDesc"
                                End If

                                If oSalesOrderLineGroupRet.Quantity <> "" Then
                                    ' The group Quantity uses Convert.ToDecimal, so "2" binds 2
                                    ' and "1.5" binds 1.5 under en-US.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oSalesOrderLineGroupRet.Quantity))
                                    CmdStr = CmdStr & ",Quantity"
                                    CmdStrValue = CmdStrValue & ",@Quantity"
                                End If

                                If oSalesOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup accepts only "True" or "False" text,
                                    ' like the other booleans.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(oSalesOrderLineGroupRet.IsPrintItemsInGroup))
                                    CmdStr = CmdStr & ",IsPrintItemsInGroup"
                                    CmdStrValue = CmdStrValue & ",@IsPrintItemsInGroup"
                                End If

                                If oSalesOrderLineGroupRet.TotalAmount <> "" Then
                                    ' TotalAmount here is the group's total, stored as parsed and
                                    ' not compared with the sum of its lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesOrderLineGroupRet.TotalAmount))
                                    CmdStr = CmdStr & ",TotalAmount"
                                    CmdStrValue = CmdStrValue & ",@TotalAmount"
                                End If

                                ' Group custom fields follow the always-listed rule, binding
                                ' DBNull.Value when empty.
                                If oSalesOrderLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oSalesOrderLineGroupRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField1"
                                CmdStrValue = CmdStrValue & ",@CustomField1"

                                If oSalesOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oSalesOrderLineGroupRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField2"
                                CmdStrValue = CmdStrValue & ",@CustomField2"

                                If oSalesOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oSalesOrderLineGroupRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField3"
                                CmdStrValue = CmdStrValue & ",@CustomField3"

                                If oSalesOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oSalesOrderLineGroupRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField4"
                                CmdStrValue = CmdStrValue & ",@CustomField4"

                                If oSalesOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oSalesOrderLineGroupRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField5"
                                CmdStrValue = CmdStrValue & ",@CustomField5"

                                If oSalesOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oSalesOrderLineGroupRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField6"
                                CmdStrValue = CmdStrValue & ",@CustomField6"

                                If oSalesOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oSalesOrderLineGroupRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField7"
                                CmdStrValue = CmdStrValue & ",@CustomField7"

                                If oSalesOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oSalesOrderLineGroupRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField8"
                                CmdStrValue = CmdStrValue & ",@CustomField8"

                                If oSalesOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oSalesOrderLineGroupRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField9"
                                CmdStrValue = CmdStrValue & ",@CustomField9"

                                If oSalesOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oSalesOrderLineGroupRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField10"
                                CmdStrValue = CmdStrValue & ",@CustomField10"

                                If oSalesOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oSalesOrderLineGroupRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField11"
                                CmdStrValue = CmdStrValue & ",@CustomField11"

                                If oSalesOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oSalesOrderLineGroupRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField12"
                                CmdStrValue = CmdStrValue & ",@CustomField12"

                                If oSalesOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oSalesOrderLineGroupRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField13"
                                CmdStrValue = CmdStrValue & ",@CustomField13"

                                If oSalesOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oSalesOrderLineGroupRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField14"
                                CmdStrValue = CmdStrValue & ",@CustomField14"

                                If oSalesOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oSalesOrderLineGroupRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                CmdStr = CmdStr & ",CustomField15"
                                CmdStrValue = CmdStrValue & ",@CustomField15"

                                ' PARENT_IDKEY on the group row is conditional, like on the lines.
                                If oSalesOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oSalesOrderLineGroupRet.PARENT_IDKEY)
                                    CmdStr = CmdStr & ",PARENT_IDKEY"
                                    CmdStrValue = CmdStrValue & ",@PARENT_IDKEY"
                                End If

                                If oSalesOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is included only when non-empty.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oSalesOrderLineGroupRet.GroupPARENT_IDKEY)
                                    CmdStr = CmdStr & ",GroupPARENT_IDKEY"
                                    CmdStrValue = CmdStrValue & ",@GroupPARENT_IDKEY"
                                End If

                                If oSalesOrderLineGroupRet.SeqNum <> -1 Then
                                    ' SeqNum is bound as text, as for the linked transactions and
                                    ' lines.
                                    .Parameters.AddWithValue("@SeqNum", oSalesOrderLineGroupRet.SeqNum.ToString)
                                    CmdStr = CmdStr & ",SeqNum"
                                    CmdStrValue = CmdStrValue & ",@SeqNum"
                                End If

                                ' The group's column and value lists are joined in the order they
                                ' were built.
                                sqlStr = sqlStr & CmdStr & " ) VALUES ( " & CmdStrValue & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlStr
                            End With
                            ' The group row is committed before its lines are deleted and
                            ' re-inserted. If a later line fails, this group row stays stored.
                            commandSQL.ExecuteNonQuery()
                            ' The connection stays open for the group-keyed delete and the nested
                            ' INSERTs that follow.
                            commandSQL.Dispose()

                            ' Keyed by the group's own TxnLineID rather than the order's TxnID. It
                            ' runs after the group row is inserted and before that group's lines.
                            ' Those lines go into salesorderlineret, the same table that holds the
                            ' order's direct lines written in the block above.
                            DeleteChildGroupRecordFromDB("salesorderlineret", oSalesOrderLineGroupRet.TxnLineID)

                            ' Nested lines are built exactly like the direct lines above. A change
                            ' to one column list must be made in both places. No cancel check or
                            ' progress event runs inside this loop.
                            For Each oSalesOrderLineRet As SalesOrderLineRet In oSalesOrderLineGroupRet.salesOrderLineRetList
                                ' Both lists are emptied for each nested line, so the group's own
                                ' columns never leak into a line statement.
                                CmdStr = ""
                                CmdStrValue = ""
                                ' Nested lines go into the same table as the direct lines written
                                ' earlier for this order.
                                sqlStr = "INSERT INTO salesorderlineret ( "
                                commandSQL = New SqlClient.SqlCommand
                                'insert
                                With commandSQL
                                    .Parameters.Clear()
                                    ' A nested line's TxnLineID leads the column list, exactly as
                                    ' for a direct line.
                                    If oSalesOrderLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", oSalesOrderLineRet.TxnLineID)
                                        CmdStr = CmdStr & "TxnLineID"
                                        CmdStrValue = CmdStrValue & "@TxnLineID"
                                    End If

                                    ' Item IDs on nested lines are written here, though the
                                    ' loaders in PopulateBlock and RefreshFromQB never add them to
                                    ' gTxnLineItemIDKEY.
                                    If oSalesOrderLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", oSalesOrderLineRet.ItemRef_ListID)
                                        CmdStr = CmdStr & ",ItemRef_ListID"
                                        CmdStrValue = CmdStrValue & ",@ItemRef_ListID"
                                    End If

                                    If oSalesOrderLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", oSalesOrderLineRet.ItemRef_FullName)
                                        CmdStr = CmdStr & ",ItemRef_FullName"
                                        CmdStrValue = CmdStrValue & ",@ItemRef_FullName"
                                    End If

                                    If oSalesOrderLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", oSalesOrderLineRet.Desc)
                                        CmdStr = CmdStr & ",[Desc]"
                                        CmdStrValue = CmdStrValue & ",@FooDesc"
                                    End If

                                    If oSalesOrderLineRet.Quantity <> "" Then
                                        ' Quantity on a nested line is parsed with
                                        ' Convert.ToDecimal, as on a direct line.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oSalesOrderLineRet.Quantity))
                                        CmdStr = CmdStr & ",Quantity"
                                        CmdStrValue = CmdStrValue & ",@Quantity"
                                    End If

                                    If oSalesOrderLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", oSalesOrderLineRet.UnitOfMeasure)
                                        CmdStr = CmdStr & ",UnitOfMeasure"
                                        CmdStrValue = CmdStrValue & ",@UnitOfMeasure"
                                    End If

                                    If oSalesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oSalesOrderLineRet.OverrideUOMSetRef_ListID)
                                        CmdStr = CmdStr & ",OverrideUOMSetRef_ListID"
                                        CmdStrValue = CmdStrValue & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If oSalesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oSalesOrderLineRet.OverrideUOMSetRef_FullName)
                                        CmdStr = CmdStr & ",OverrideUOMSetRef_FullName"
                                        CmdStrValue = CmdStrValue & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If oSalesOrderLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oSalesOrderLineRet.Rate))
                                        CmdStr = CmdStr & ",Rate"
                                        CmdStrValue = CmdStrValue & ",@Rate"
                                    End If

                                    If oSalesOrderLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oSalesOrderLineRet.RatePercent))
                                        CmdStr = CmdStr & ",RatePercent"
                                        CmdStrValue = CmdStrValue & ",@RatePercent"
                                    End If

                                    If oSalesOrderLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", oSalesOrderLineRet.ClassRef_ListID)
                                        CmdStr = CmdStr & ",ClassRef_ListID"
                                        CmdStrValue = CmdStrValue & ",@ClassRef_ListID"
                                    End If

                                    If oSalesOrderLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", oSalesOrderLineRet.ClassRef_FullName)
                                        CmdStr = CmdStr & ",ClassRef_FullName"
                                        CmdStrValue = CmdStrValue & ",@ClassRef_FullName"
                                    End If

                                    If oSalesOrderLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oSalesOrderLineRet.Amount))
                                        CmdStr = CmdStr & ",Amount"
                                        CmdStrValue = CmdStrValue & ",@Amount"
                                    End If

                                    If oSalesOrderLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", oSalesOrderLineRet.InvSiteRef_ListID)
                                        CmdStr = CmdStr & ",InvSiteRef_ListID"
                                        CmdStrValue = CmdStrValue & ",@InvSiteRef_ListID"
                                    End If

                                    If oSalesOrderLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", oSalesOrderLineRet.InvSiteRef_FullName)
                                        CmdStr = CmdStr & ",InvSiteRef_FullName"
                                        CmdStrValue = CmdStrValue & ",@InvSiteRef_FullName"
                                    End If

                                    If oSalesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", oSalesOrderLineRet.InvSiteLocRef_ListID)
                                        CmdStr = CmdStr & ",InvSiteLocRef_ListID"
                                        CmdStrValue = CmdStrValue & ",@InvSiteLocRef_ListID"
                                    End If

                                    If oSalesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", oSalesOrderLineRet.InvSiteLocRef_FullName)
                                        CmdStr = CmdStr & ",InvSiteLocRef_FullName"
                                        CmdStrValue = CmdStrValue & ",@InvSiteLocRef_FullName"
                                    End If

                                    If oSalesOrderLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", oSalesOrderLineRet.SerialNumber)
                                        CmdStr = CmdStr & ",SerialNumber"
                                        CmdStrValue = CmdStrValue & ",@SerialNumber"
                                    End If

                                    If oSalesOrderLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", oSalesOrderLineRet.LotNumber)
                                        CmdStr = CmdStr & ",LotNumber"
                                        CmdStrValue = CmdStrValue & ",@LotNumber"
                                    End If

                                    If oSalesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oSalesOrderLineRet.SalesTaxCodeRef_ListID)
                                        CmdStr = CmdStr & ",SalesTaxCodeRef_ListID"
                                        CmdStrValue = CmdStrValue & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If oSalesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oSalesOrderLineRet.SalesTaxCodeRef_FullName)
                                        CmdStr = CmdStr & ",SalesTaxCodeRef_FullName"
                                        CmdStrValue = CmdStrValue & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' Invoiced is parsed as a decimal here too, so boolean text
                                    ' throws and ends the whole group block.
                                    If oSalesOrderLineRet.Invoiced <> "" Then
                                        .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(oSalesOrderLineRet.Invoiced))
                                        CmdStr = CmdStr & ",Invoiced"
                                        CmdStrValue = CmdStrValue & ",@Invoiced"
                                    End If

                                    If oSalesOrderLineRet.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(oSalesOrderLineRet.IsManuallyClosed))
                                        CmdStr = CmdStr & ",IsManuallyClosed"
                                        CmdStrValue = CmdStrValue & ",@IsManuallyClosed"
                                    End If

                                    If oSalesOrderLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", oSalesOrderLineRet.Other1)
                                        CmdStr = CmdStr & ",Other1"
                                        CmdStrValue = CmdStrValue & ",@Other1"
                                    End If

                                    If oSalesOrderLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", oSalesOrderLineRet.Other2)
                                        CmdStr = CmdStr & ",Other2"
                                        CmdStrValue = CmdStrValue & ",@Other2"
                                    End If

                                    ' Nested-line custom fields are always listed and bind
                                    ' DBNull.Value when empty.
                                    If oSalesOrderLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", oSalesOrderLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField1"
                                    CmdStrValue = CmdStrValue & ",@CustomField1"

                                    If oSalesOrderLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", oSalesOrderLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField2"
                                    CmdStrValue = CmdStrValue & ",@CustomField2"

                                    If oSalesOrderLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", oSalesOrderLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField3"
                                    CmdStrValue = CmdStrValue & ",@CustomField3"

                                    If oSalesOrderLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", oSalesOrderLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField4"
                                    CmdStrValue = CmdStrValue & ",@CustomField4"

                                    If oSalesOrderLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", oSalesOrderLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField5"
                                    CmdStrValue = CmdStrValue & ",@CustomField5"

                                    If oSalesOrderLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", oSalesOrderLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField6"
                                    CmdStrValue = CmdStrValue & ",@CustomField6"

                                    If oSalesOrderLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", oSalesOrderLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField7"
                                    CmdStrValue = CmdStrValue & ",@CustomField7"

                                    If oSalesOrderLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", oSalesOrderLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField8"
                                    CmdStrValue = CmdStrValue & ",@CustomField8"

                                    If oSalesOrderLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", oSalesOrderLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField9"
                                    CmdStrValue = CmdStrValue & ",@CustomField9"

                                    If oSalesOrderLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", oSalesOrderLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField10"
                                    CmdStrValue = CmdStrValue & ",@CustomField10"

                                    If oSalesOrderLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", oSalesOrderLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField11"
                                    CmdStrValue = CmdStrValue & ",@CustomField11"

                                    If oSalesOrderLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", oSalesOrderLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField12"
                                    CmdStrValue = CmdStrValue & ",@CustomField12"

                                    If oSalesOrderLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", oSalesOrderLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField13"
                                    CmdStrValue = CmdStrValue & ",@CustomField13"

                                    If oSalesOrderLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", oSalesOrderLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField14"
                                    CmdStrValue = CmdStrValue & ",@CustomField14"

                                    If oSalesOrderLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", oSalesOrderLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    CmdStr = CmdStr & ",CustomField15"
                                    CmdStrValue = CmdStrValue & ",@CustomField15"

                                    ' PARENT_IDKEY is conditional on nested lines too.
                                    If oSalesOrderLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oSalesOrderLineRet.PARENT_IDKEY)
                                        CmdStr = CmdStr & ",PARENT_IDKEY"
                                        CmdStrValue = CmdStrValue & ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is included only with a value.
                                    If oSalesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", oSalesOrderLineRet.GroupPARENT_IDKEY)
                                        CmdStr = CmdStr & ",GroupPARENT_IDKEY"
                                        CmdStrValue = CmdStrValue & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' SeqNum is bound as text for nested lines too.
                                    If oSalesOrderLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", oSalesOrderLineRet.SeqNum.ToString)
                                        CmdStr = CmdStr & ",SeqNum"
                                        CmdStrValue = CmdStrValue & ",@SeqNum"
                                    End If

                                    ' Worked example: a nested line with TxnLineID, ItemRef_ListID
                                    ' and Quantity filled gives "INSERT INTO salesorderlineret (
                                    ' TxnLineID,ItemRef_ListID,Quantity,CustomField1,...,CustomField15
                                    ' ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@Quantity,@CustomField1,...,@CustomField15
                                    ' )".
                                    sqlStr = sqlStr & CmdStr & " ) VALUES ( " & CmdStrValue & " )"

                                    ' The nested line uses the shared connection like every other
                                    ' statement here.
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlStr
                                End With
                                ' Each nested line commits on its own. A failure leaves earlier
                                ' lines of the group inserted and ends the whole group block for
                                ' this order.
                                commandSQL.ExecuteNonQuery()
                                ' The command is disposed after each nested line. The connection
                                ' stays open for the next order.
                                commandSQL.Dispose()
                            Next
                        Next

                        ' Raised only when every group and every nested line of this order went
                        ' in.
                        RaiseEvent ChildTableEvent("")
                        ' Reset only after every group and all nested lines went in without an
                        ' exception.
                        totalSalesOrderLineGroupRet = 0
                    Catch ex As Exception
                        ' The logged statement is the last one being built or run, which may be a
                        ' group row or a nested line.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesOrder.TxnID & ". " & sqlStr & " " & ex.Message, gMyName, False)
                        ' The same step label as every other Catch in this method. After it,
                        ' processing moves on to the next order.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            End If
        Next  '_salesOrderList
    End Sub
#End Region

End Class
