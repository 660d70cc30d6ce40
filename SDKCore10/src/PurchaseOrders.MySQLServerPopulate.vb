Imports System.Collections.Generic
Imports LSSchedulerServerController

Partial Public Class PurchaseOrders

#Region "Populate db"

    ''' <summary>
    ''' Copies every order in _purchaseOrderList into MySQL in two phases. First each purchaseorder
    ''' header row is updated or inserted. Then, only when gSupportSubTablesPopulate is set, three
    ''' passes rewrite linkedtxnret, purchaseorderlineret and purchaseorderlinegroupret. All passes
    ''' share oConnMySQL, which must already be open, because this method never opens or closes it.
    ''' No transaction is used, so every statement that succeeds stays written even if a later one
    ''' fails or the run is cancelled.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _purchaseOrderList As List(Of PurchaseOrder))

        ' These four strings are reused by every statement in the method. sql always holds the
        ' statement being built or last run, and that text is what the error log shows when
        ' something throws.
        Dim sqlCount As String = ""
        ' Of the four strings, only sql is read by the three Catch blocks. In every child pass,
        ' sql is set to the bare prefix, such as "INSERT INTO linkedtxnret ( ", before any value
        ' is converted. The column lists are joined into it only after every conversion succeeds.
        ' So a conversion failure in a child pass logs just that prefix, while a database failure
        ' logs the full statement with its @names.
        Dim sql As String = ""
        ' sqlInsert holds the comma-separated column names of the INSERT being built. It is
        ' emptied before every INSERT, header or child. A column listed for one row therefore
        ' cannot appear in the next row's statement, even though the variable lives for the whole
        ' method.
        Dim sqlInsert As String = ""
        ' sqlInsertValues holds the @placeholders for the same INSERT. Each placeholder is
        ' appended in the same block as its column name and its AddWithValue call. So the nth
        ' column, the nth placeholder and a bound parameter of that name always come together.
        Dim sqlInsertValues As String = ""


        ' Declared as Object because ExecuteScalar returns Object. For COUNT(*) it holds a boxed
        ' Int64, and the "> 0" test below compares it late-bound.
        Dim qRecordcount As Object = 0
        ' Running totals of child rows across all orders. They are only used as the denominator of
        ' ChildRecordEvent in the child passes.
        Dim qlinkTxnRecordcount As Int64 = 0
        ' Like the other two totals, this one grows only from orders whose header statement
        ' succeeded. It counts the top-level lines in purchaseOrderLineRetList, not the member
        ' lines held inside groups. The group pass still reports its member lines against this
        ' total.
        Dim qrecordcountLineRet As Int64 = 0
        ' Counts group rows only. For example, orders holding 1 and 2 groups give 3, whatever
        ' number of member lines those groups contain.
        Dim qrecordcountLineGroupRet As Int64 = 0

        ' Each order has its own Try. A bad date, number or SQL error in one order is logged, and
        ' the loop moves on to the next order.
        For Each purchaseOrder As PurchaseOrder In _purchaseOrderList
            ' The Try also covers the COUNT(*) query. A database error during the existence check
            ' is therefore logged against this order's TxnID, and the loop goes on to the next
            ' order with the same connection and the same counters.
            Try
                ' Cancellation is checked before each order. Exit Sub leaves every header already
                ' written in place and skips all child passes.
                If gCancel = True Then
                    ' The event is raised before leaving, while gRowsAdded and gRowsUpdated still
                    ' hold the totals reached so far. This method only ever adds to those two
                    ' counters. They keep their values from before the call, plus the rows written
                    ' in this run.
                    RaiseEvent CancelEvent()
                    ' Leaving here also skips the child totals for this order and every later one.
                    ' The child passes are skipped as well, so those partial totals are never
                    ' read.
                    Exit Sub
                End If

                ' Cleared so that a failure in the count query logs an empty statement rather than
                ' the previous order's UPDATE or INSERT.
                sql = ""

                ' Raised once per order, so a caller that shows status sees the same text repeated
                ' for every header row.
                RaiseEvent StatusEvent("Sending to database: " & "PurchaseOrder")

                ' The existence check runs when any one of the three flags holds. When none holds
                ' the query is skipped and qRecordcount keeps whatever it already holds, which is
                ' 0 before the first order. "Or" evaluates all three operands, but none of them
                ' has a side effect.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' TxnID is passed as a parameter, so its text never becomes part of the SQL.
                    sqlCount = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = @TxnID"
                    ' commandMySQL is not declared in this method, so each New replaces whatever
                    ' command that shared variable held. This count command receives oConnMySQL in
                    ' its constructor. The UPDATE and INSERT commands below get their connection
                    ' only after their text is complete.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlCount, oConnMySQL)
                    ' AddWithValue takes the parameter type from the value, so TxnID is compared
                    ' as a string. The same TxnID is bound again as @TxnID in the UPDATE or INSERT
                    ' that follows, so the row counted here is the row that statement writes.
                    commandMySQL.Parameters.AddWithValue("@TxnID", purchaseOrder.TxnID)
                    ' A count of 0 means no row with this TxnID exists yet.
                    qRecordcount = commandMySQL.ExecuteScalar()
                End If

                ' Any count above zero takes the UPDATE branch. A count of 2 for a repeated TxnID
                ' still updates, and the WHERE clause then matches every such row.
                If qRecordcount > 0 Then
                    ' The prefix must stay exactly "UPDATE purchaseorder Set ", including the
                    ' mixed-case Set and the trailing space. The Replace just before the WHERE
                    ' clause searches for this literal text to drop the comma that the first
                    ' appended clause may bring.
                    sql = "UPDATE purchaseorder Set "
                    ' A fresh command is built for each statement, so parameters from the count
                    ' query or an earlier order never carry over.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                    ' Each If inside this With adds one parameter and one SET clause of the same
                    ' name. After the block, the command therefore holds exactly one parameter per
                    ' clause, plus @TxnID when the WHERE clause is added. The text and the
                    ' connection are attached only at the end of the block.
                    With commandMySQL
                        .Parameters.Clear()

                        ' Because sql grows clause by clause while values are converted, a
                        ' conversion that throws leaves sql ending at the last clause added. A bad
                        ' TxnDate, for example, logs text that ends in
                        ' ",TemplateRef_FullName=@TemplateRef_FullName", which points to the field
                        ' right after it. The INSERT branch gives no such hint, because its lists
                        ' join sql only at the end.
                        If purchaseOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A value it
                            ' cannot read throws FormatException, and the Catch below logs it.
                            ' Nothing is written for this order, and neither row counter is
                            ' raised.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(purchaseOrder.TimeCreated))
                            ' TimeCreated is the only SET clause appended without a leading comma.
                            ' Every later clause begins with one, which lets any combination of
                            ' clauses be appended one after another.
                            sql = sql & "TimeCreated=@TimeCreated"
                        End If
                        ' When TimeCreated is empty, this clause, or whichever present clause
                        ' comes next, is the first after Set and brings its comma along. That
                        ' gives, for example, "UPDATE purchaseorder Set
                        ' ,TimeModified=@TimeModified". The Replace before the WHERE clause
                        ' removes that comma.
                        If purchaseOrder.TimeModified <> "" Then
                            ' Convert.ToDateTime returns local time, so a text carrying a UTC
                            ' offset is shifted to the machine's time zone before it is bound. On
                            ' a machine at UTC, 10:00 with an offset of -05:00 is bound as 15:00.
                            ' A text without an offset is bound as written.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(purchaseOrder.TimeModified))
                            sql = sql & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence and TxnNumber are set only when present. An empty source
                        ' value leaves the stored value untouched.
                        If purchaseOrder.EditSequence <> "" Then
                            ' EditSequence is bound as the string exactly as received, with no
                            ' parsing, so it cannot throw here. Only the exact empty string leaves
                            ' the stored value unchanged.
                            .Parameters.AddWithValue("@EditSequence", purchaseOrder.EditSequence)
                            sql = sql & ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse accepts a leading sign and surrounding white space. So "
                        ' 1042 " binds 1042 and "-7" binds -7. A thousands separator or a decimal
                        ' point, as in "1,042" or "1042.0", throws FormatException.
                        If purchaseOrder.TxnNumber <> "" Then
                            ' Integer.Parse throws OverflowException above 2147483647 and
                            ' FormatException on non-digits. Either one ends this order in the
                            ' Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(purchaseOrder.TxnNumber))
                            sql = sql & ",TxnNumber=@TxnNumber"
                        End If
                        ' Reference and text fields like this one always get their SET clause,
                        ' even when the value is empty. An empty source value sends NULL and
                        ' clears the stored column. Fields set only inside their If block keep the
                        ' stored value instead.
                        If purchaseOrder.VendorRef_ListID <> "" Then
                            ' Only the exact empty string counts as empty. A value of a single
                            ' space is therefore stored as that space rather than as NULL. This
                            ' method never trims values itself.
                            .Parameters.AddWithValue("@VendorRef_ListID", purchaseOrder.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which the connector sends as SQL
                            ' NULL whatever the column's type. The parameter name is still added,
                            ' so the clause that follows the If/Else always has a value to refer
                            ' to.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' The clause is appended outside the If/Else, so the parameter and its
                        ' clause are always added as a pair.
                        sql = sql & ",VendorRef_ListID=@VendorRef_ListID"
                        ' The ListID and FullName of each reference are tested on their own. A
                        ' source that sends a FullName but no ListID therefore stores the name
                        ' beside a NULL ListID, and the reverse holds too.
                        If purchaseOrder.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", purchaseOrder.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        ' Counting every clause in this statement, 57 are added whatever the
                        ' source holds, and 21 more only when their value is present. The SET list
                        ' therefore has between 57 and 78 assignments and is never empty.
                        sql = sql & ",VendorRef_FullName=@VendorRef_FullName"
                        If purchaseOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrder.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ClassRef_ListID=@ClassRef_ListID"
                        ' The header has ten reference pairs named _ListID and _FullName. Eight of
                        ' them (vendor, class, site, site location, ship-to entity, template,
                        ' terms and ship method) are cleared to NULL on empty. The other two,
                        ' currency and sales-tax code, keep the stored value.
                        If purchaseOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrder.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ClassRef_FullName=@ClassRef_FullName"
                        ' Each of the four site and site-location columns below is set to NULL on
                        ' its own when its source value is empty, even if the other three still
                        ' carry values.
                        If purchaseOrder.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", purchaseOrder.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        If purchaseOrder.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", purchaseOrder.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        ' The site-location pair is separate from the site pair above, so a source
                        ' can clear the location while keeping the site, or the reverse, and the
                        ' stored row follows it exactly.
                        If purchaseOrder.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrder.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        If purchaseOrder.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrder.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        ' ShipToEntityRef is written like the other cleared references. A header
                        ' that sends no ship-to entity clears both stored ship-to columns on
                        ' update, while the INSERT branch would simply leave them out.
                        If purchaseOrder.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", purchaseOrder.ShipToEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ShipToEntityRef_ListID=@ShipToEntityRef_ListID"
                        If purchaseOrder.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", purchaseOrder.ShipToEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ShipToEntityRef_FullName=@ShipToEntityRef_FullName"
                        ' TemplateRef closes the run of twelve reference clauses that open the
                        ' always-present part of the SET list. All twelve are bound even when
                        ' every one of them is NULL.
                        If purchaseOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", purchaseOrder.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",TemplateRef_ListID=@TemplateRef_ListID"
                        If purchaseOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", purchaseOrder.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' TxnDate, like the other dates, numbers and booleans in this statement,
                        ' is left out of the SET list when empty, so the stored value survives.
                        If purchaseOrder.TxnDate <> "" Then
                            ' TxnDate uses the same culture-bound Convert.ToDateTime as
                            ' TimeCreated. A slash-separated date whose first two parts are both
                            ' 12 or less is read day-first under one culture and month-first under
                            ' another, so the text has to match the current culture's format.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(purchaseOrder.TxnDate))
                            sql = sql & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is text, so it follows the clear-on-empty rule and becomes
                        ' NULL when the source has none.
                        If purchaseOrder.RefNumber <> "" Then
                            ' RefNumber is bound as text with no parsing, so leading zeros and
                            ' letters are kept exactly as received.
                            .Parameters.AddWithValue("@RefNumber", purchaseOrder.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sql = sql & ",RefNumber=@RefNumber"
                        ' The ten vendor address fields and the ten ship address fields below all
                        ' follow the clear-on-empty rule. Removing one address line in the source
                        ' therefore removes it here too.
                        If purchaseOrder.VendorAddress_Addr1 <> "" Then
                            ' The vendor address is written field by field. Replacing a three-line
                            ' address with a two-line one sets Addr3 to NULL instead of leaving
                            ' the old third line behind.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", purchaseOrder.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        ' Addr2 through Addr5 are each cleared on their own. An address shortened
                        ' from five lines to one therefore clears four columns in a single update.
                        If purchaseOrder.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", purchaseOrder.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        If purchaseOrder.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", purchaseOrder.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        If purchaseOrder.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", purchaseOrder.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        If purchaseOrder.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", purchaseOrder.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        ' City, State and PostalCode are plain text here. A postal code such as
                        ' "01234" keeps its leading zero, because it is never converted to a
                        ' number.
                        If purchaseOrder.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", purchaseOrder.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_City=@VendorAddress_City"
                        If purchaseOrder.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", purchaseOrder.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_State=@VendorAddress_State"
                        If purchaseOrder.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", purchaseOrder.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        If purchaseOrder.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", purchaseOrder.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Country=@VendorAddress_Country"
                        If purchaseOrder.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", purchaseOrder.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        sql = sql & ",VendorAddress_Note=@VendorAddress_Note"
                        ' The ship address mirrors the vendor address block, with the same ten
                        ' columns and the same NULL-on-empty rule. All twenty address columns are
                        ' therefore present in every UPDATE.
                        If purchaseOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", purchaseOrder.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If purchaseOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", purchaseOrder.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If purchaseOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", purchaseOrder.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If purchaseOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", purchaseOrder.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If purchaseOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", purchaseOrder.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If purchaseOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", purchaseOrder.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_City=@ShipAddress_City"
                        If purchaseOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", purchaseOrder.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_State=@ShipAddress_State"
                        If purchaseOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", purchaseOrder.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If purchaseOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", purchaseOrder.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Country=@ShipAddress_Country"
                        If purchaseOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", purchaseOrder.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Note=@ShipAddress_Note"
                        ' Terms references follow the clear-on-empty rule. Due and expected dates,
                        ' which come next, do not.
                        If purchaseOrder.TermsRef_ListID <> "" Then
                            ' Because empty terms are cleared and an empty DueDate below is kept,
                            ' a row can end up holding NULL terms next to a due date kept from an
                            ' earlier write.
                            .Parameters.AddWithValue("@TermsRef_ListID", purchaseOrder.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",TermsRef_ListID=@TermsRef_ListID"
                        If purchaseOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", purchaseOrder.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",TermsRef_FullName=@TermsRef_FullName"
                        ' Both dates are skipped when empty, so a stored due or expected date is
                        ' never cleared by this statement.
                        If purchaseOrder.DueDate <> "" Then
                            ' Both dates use the same culture-bound parse as TxnDate. If either
                            ' one throws, the order ends before the statement runs, so no column
                            ' of this header is changed by this order at all.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(purchaseOrder.DueDate))
                            sql = sql & ",DueDate=@DueDate"
                        End If
                        If purchaseOrder.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(purchaseOrder.ExpectedDate))
                            sql = sql & ",ExpectedDate=@ExpectedDate"
                        End If
                        ' ShipMethodRef is cleared on empty like the other references. It can
                        ' therefore become NULL while ExpectedDate, just above, keeps an older
                        ' value.
                        If purchaseOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", purchaseOrder.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If purchaseOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", purchaseOrder.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' FOB is free text and is cleared to NULL when empty.
                        If purchaseOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", purchaseOrder.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        sql = sql & ",FOB=@FOB"
                        ' Because TotalAmount is kept when empty, a zero total has to arrive as
                        ' text such as "0" or "0.00" to overwrite a stored amount.
                        If purchaseOrder.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the current culture's decimal separator. For
                            ' example, "1234.50" gives 1234.50 under a culture that uses a point,
                            ' and throws FormatException under one that uses a comma.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrder.TotalAmount))
                            sql = sql & ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency and exchange-rate fields are written only when present.
                        ' Unlike the vendor and class references, an empty source keeps the
                        ' existing value.
                        If purchaseOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", purchaseOrder.CurrencyRef_ListID)
                            sql = sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If purchaseOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", purchaseOrder.CurrencyRef_FullName)
                            sql = sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate and TotalAmountInHomeCurrency go through the same
                        ' culture-dependent decimal conversion as TotalAmount.
                        If purchaseOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(purchaseOrder.ExchangeRate))
                            sql = sql & ",ExchangeRate=@ExchangeRate"
                        End If
                        If purchaseOrder.TotalAmountInHomeCurrency <> "" Then
                            ' TotalAmountInHomeCurrency is written independently of TotalAmount.
                            ' When only one of the two arrives, one column changes and the other
                            ' keeps its stored value.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(purchaseOrder.TotalAmountInHomeCurrency))
                            sql = sql & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' Memo and VendorMsg are cleared to NULL when empty.
                        If purchaseOrder.Memo <> "" Then
                            ' Memo can hold any text, including quotes or semicolons. It travels
                            ' as a parameter value and never becomes part of the SQL text.
                            .Parameters.AddWithValue("@Memo", purchaseOrder.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sql = sql & ",Memo=@Memo"
                        If purchaseOrder.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", purchaseOrder.VendorMsg)
                        Else
                            .Parameters.AddWithValue("@VendorMsg", Convert.DBNull)
                        End If
                        sql = sql & ",VendorMsg=@VendorMsg"
                        If purchaseOrder.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. A
                            ' value such as "1" or "yes" throws FormatException, which ends this
                            ' order in the Catch.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(purchaseOrder.IsToBePrinted))
                            sql = sql & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        ' Convert.ToBoolean ignores letter case and surrounding white space, so "
                        ' TRUE " binds True. "1" and "yes" still throw.
                        If purchaseOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(purchaseOrder.IsToBeEmailed))
                            sql = sql & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If purchaseOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(purchaseOrder.IsTaxIncluded))
                            sql = sql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' Sales-tax code references are written only when present, so an empty
                        ' source leaves them as stored.
                        If purchaseOrder.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrder.SalesTaxCodeRef_ListID)
                            sql = sql & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If purchaseOrder.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrder.SalesTaxCodeRef_FullName)
                            sql = sql & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' Other1 and Other2 follow the clear-on-empty rule, like the address
                        ' fields.
                        If purchaseOrder.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", purchaseOrder.Other1)
                        Else
                            .Parameters.AddWithValue("@Other1", Convert.DBNull)
                        End If
                        sql = sql & ",Other1=@Other1"
                        If purchaseOrder.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", purchaseOrder.Other2)
                        Else
                            .Parameters.AddWithValue("@Other2", Convert.DBNull)
                        End If
                        sql = sql & ",Other2=@Other2"
                        ' IsManuallyClosed and IsFullyReceived are only updated when the source
                        ' sends a value. An empty string is not read as false.
                        If purchaseOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrder.IsManuallyClosed))
                            sql = sql & ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        If purchaseOrder.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(purchaseOrder.IsFullyReceived))
                            sql = sql & ",IsFullyReceived=@IsFullyReceived"
                        End If
                        ' ExternalGUID is written only when present and is never cleared by this
                        ' statement.
                        If purchaseOrder.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a string and is not checked as a GUID here,
                            ' so any non-empty text is stored as received.
                            .Parameters.AddWithValue("@ExternalGUID", purchaseOrder.ExternalGUID)
                            sql = sql & ",ExternalGUID=@ExternalGUID"
                        End If
                        'CustomField1
                        If purchaseOrder.CustomField1 <> "" Then
                            ' All fifteen custom fields are always written. Each is NULL when
                            ' empty, so a custom value removed at the source is removed here as
                            ' well.
                            .Parameters.AddWithValue("@CustomField1", purchaseOrder.CustomField1)
                        Else
                            ' With DBNull for an empty custom field, a stored custom value is
                            ' removed on update whenever the source value for that field is empty.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField1=@CustomField1"
                        'CustomField2
                        If purchaseOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", purchaseOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField2=@CustomField2"
                        'CustomField3
                        If purchaseOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", purchaseOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField3=@CustomField3"
                        'CustomField4
                        If purchaseOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", purchaseOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField4=@CustomField4"
                        'CustomField5
                        If purchaseOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", purchaseOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField5=@CustomField5"
                        'CustomField6
                        If purchaseOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", purchaseOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField6=@CustomField6"
                        'CustomField7
                        If purchaseOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", purchaseOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField7=@CustomField7"
                        'CustomField8
                        If purchaseOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", purchaseOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField8=@CustomField8"
                        'CustomField9
                        If purchaseOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", purchaseOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField9=@CustomField9"
                        'CustomField10
                        If purchaseOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", purchaseOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField10=@CustomField10"
                        'CustomField11
                        If purchaseOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", purchaseOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField11=@CustomField11"
                        'CustomField12
                        If purchaseOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", purchaseOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField12=@CustomField12"
                        'CustomField13
                        If purchaseOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", purchaseOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField13=@CustomField13"
                        'CustomField14
                        If purchaseOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", purchaseOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField14=@CustomField14"
                        'CustomField15
                        If purchaseOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", purchaseOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField15=@CustomField15"

                        ' UserData is written only when non-empty, so a stored value survives a
                        ' source that sends none.
                        If purchaseOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", purchaseOrder.UserData)
                            sql = sql & ",UserData=@UserData"
                        End If

                        ' At most one comma can sit right after Set, because each clause brings
                        ' exactly one leading comma and only TimeCreated brings none. With
                        ' TimeCreated empty, "UPDATE purchaseorder Set
                        ' ,TimeModified=@TimeModified,..." becomes "UPDATE purchaseorder Set
                        ' TimeModified=@TimeModified,...". When TimeCreated is present there is no
                        ' such comma, and Replace changes nothing.
                        sql = sql.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")

                        ' The WHERE clause is appended after the Replace, so the Replace only ever
                        ' sees the SET list.
                        If purchaseOrder.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", purchaseOrder.TxnID)
                            ' The WHERE clause uses the same TxnID value that the COUNT(*) query
                            ' matched, so the row that chose this branch is the row the statement
                            ' targets.
                            sql = sql & " WHERE TxnID=@TxnID"
                        End If

                        ' The connection is attached only after the SQL text is complete. The
                        ' statement runs on the shared oConnMySQL.
                        .Connection = oConnMySQL
                        ' CommandType.Text tells the command to run sql as a plain statement
                        ' rather than as the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' The text is assigned once here, after the Replace and the WHERE clause,
                        ' so the command never sees a partly built SET list.
                        .CommandText = sql
                    End With
                    ' A failure here skips the Dispose and the counter below, and goes straight to
                    ' the Catch.
                    commandMySQL.ExecuteNonQuery()
                    ' Dispose is reached only when ExecuteNonQuery returns normally. The disposed
                    ' object stays in commandMySQL until the next New replaces it.
                    commandMySQL.Dispose()

                    ' This counts UPDATE statements run, not rows matched. An UPDATE that matches
                    ' no row still raises gRowsUpdated by one.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Both lists are rebuilt from scratch for every order that is inserted.
                    sqlInsert = ""
                    ' None of the three flags that gate the existence check is assigned in this
                    ' method. While they stay unchanged, either every order is checked or none is.
                    ' With no check, qRecordcount stays 0 and every order comes here.
                    sqlInsertValues = ""
                    ' The INSERT text joins sql only after every value is converted. A conversion
                    ' failure in this branch therefore logs just "INSERT INTO purchaseorder ( ",
                    ' with no column list.
                    sql = "INSERT INTO purchaseorder ( "

                    ' The new command has no connection yet. oConnMySQL is attached just before
                    ' execution, after the column and value lists are joined.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                    With commandMySQL
                        .Parameters.Clear()

                        ' The column list and the value list are built in step. TxnID opens both
                        ' lists without a comma, and every later field appends ",Name" and
                        ' ",@Name". The two lists therefore always have the same length and order.
                        If purchaseOrder.TxnID <> "" Then
                            ' This TxnID is the key the COUNT(*) query looks for. An order
                            ' inserted here is found by that query on a later run, whenever the
                            ' check runs, and then takes the UPDATE branch instead.
                            .Parameters.AddWithValue("@TxnID", purchaseOrder.TxnID)
                            sqlInsert = sqlInsert & "TxnID"
                            sqlInsertValues = sqlInsertValues & "@TxnID"
                        End If
                        ' The INSERT lists only the fields that are non-empty. Any column left out
                        ' takes the table's default, which differs from the UPDATE branch, where
                        ' many text fields are sent as NULL.
                        If purchaseOrder.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are bound as DateTime values from the
                            ' same culture-bound parse as the UPDATE branch. An order with neither
                            ' gets the table's defaults for both columns.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(purchaseOrder.TimeCreated))
                            sqlInsert = sqlInsert & ",TimeCreated"
                            sqlInsertValues = sqlInsertValues & ",@TimeCreated"
                        End If
                        If purchaseOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(purchaseOrder.TimeModified))
                            sqlInsert = sqlInsert & ",TimeModified"
                            sqlInsertValues = sqlInsertValues & ",@TimeModified"
                        End If
                        If purchaseOrder.EditSequence <> "" Then
                            ' EditSequence is copied as text. An order inserted without one has no
                            ' EditSequence column in the statement at all.
                            .Parameters.AddWithValue("@EditSequence", purchaseOrder.EditSequence)
                            sqlInsert = sqlInsert & ",EditSequence"
                            sqlInsertValues = sqlInsertValues & ",@EditSequence"
                        End If
                        If purchaseOrder.TxnNumber <> "" Then
                            ' TxnNumber is parsed the same way as in the UPDATE branch, with the
                            ' same overflow and format limits.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(purchaseOrder.TxnNumber))
                            sqlInsert = sqlInsert & ",TxnNumber"
                            sqlInsertValues = sqlInsertValues & ",@TxnNumber"
                        End If
                        ' Reference fields are simply omitted when empty, rather than sent as NULL
                        ' as they are in the UPDATE branch.
                        If purchaseOrder.VendorRef_ListID <> "" Then
                            ' VendorRef_ListID and VendorRef_FullName are listed independently. An
                            ' order can therefore be inserted with only one of the two vendor
                            ' columns set.
                            .Parameters.AddWithValue("@VendorRef_ListID", purchaseOrder.VendorRef_ListID)
                            sqlInsert = sqlInsert & ",VendorRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@VendorRef_ListID"
                        End If
                        If purchaseOrder.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", purchaseOrder.VendorRef_FullName)
                            sqlInsert = sqlInsert & ",VendorRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@VendorRef_FullName"
                        End If
                        If purchaseOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrder.ClassRef_ListID)
                            sqlInsert = sqlInsert & ",ClassRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@ClassRef_ListID"
                        End If
                        If purchaseOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrder.ClassRef_FullName)
                            sqlInsert = sqlInsert & ",ClassRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@ClassRef_FullName"
                        End If
                        ' Each of the six references in this block adds zero, one or two columns,
                        ' depending on which halves are present. Together they can contribute up
                        ' to twelve columns.
                        If purchaseOrder.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", purchaseOrder.InvSiteRef_ListID)
                            sqlInsert = sqlInsert & ",InvSiteRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@InvSiteRef_ListID"
                        End If
                        If purchaseOrder.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", purchaseOrder.InvSiteRef_FullName)
                            sqlInsert = sqlInsert & ",InvSiteRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@InvSiteRef_FullName"
                        End If
                        If purchaseOrder.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrder.InvSiteLocRef_ListID)
                            sqlInsert = sqlInsert & ",InvSiteLocRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@InvSiteLocRef_ListID"
                        End If
                        If purchaseOrder.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrder.InvSiteLocRef_FullName)
                            sqlInsert = sqlInsert & ",InvSiteLocRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@InvSiteLocRef_FullName"
                        End If
                        If purchaseOrder.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", purchaseOrder.ShipToEntityRef_ListID)
                            sqlInsert = sqlInsert & ",ShipToEntityRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@ShipToEntityRef_ListID"
                        End If
                        If purchaseOrder.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", purchaseOrder.ShipToEntityRef_FullName)
                            sqlInsert = sqlInsert & ",ShipToEntityRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@ShipToEntityRef_FullName"
                        End If
                        If purchaseOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", purchaseOrder.TemplateRef_ListID)
                            sqlInsert = sqlInsert & ",TemplateRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@TemplateRef_ListID"
                        End If
                        If purchaseOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", purchaseOrder.TemplateRef_FullName)
                            sqlInsert = sqlInsert & ",TemplateRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@TemplateRef_FullName"
                        End If
                        If purchaseOrder.TxnDate <> "" Then
                            ' Dates here use the same current-culture parse as the UPDATE branch.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(purchaseOrder.TxnDate))
                            sqlInsert = sqlInsert & ",TxnDate"
                            sqlInsertValues = sqlInsertValues & ",@TxnDate"
                        End If
                        ' RefNumber is left out when empty, so a new row gets the table default
                        ' for it. An update of the same order would store NULL instead.
                        If purchaseOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", purchaseOrder.RefNumber)
                            sqlInsert = sqlInsert & ",RefNumber"
                            sqlInsertValues = sqlInsertValues & ",@RefNumber"
                        End If
                        ' A blank address line is left out. An address with only Addr1 and City
                        ' lists two of the ten vendor address columns and leaves the other eight
                        ' to their defaults.
                        If purchaseOrder.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", purchaseOrder.VendorAddress_Addr1)
                            sqlInsert = sqlInsert & ",VendorAddress_Addr1"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Addr1"
                        End If
                        If purchaseOrder.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", purchaseOrder.VendorAddress_Addr2)
                            sqlInsert = sqlInsert & ",VendorAddress_Addr2"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Addr2"
                        End If
                        If purchaseOrder.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", purchaseOrder.VendorAddress_Addr3)
                            sqlInsert = sqlInsert & ",VendorAddress_Addr3"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Addr3"
                        End If
                        If purchaseOrder.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", purchaseOrder.VendorAddress_Addr4)
                            sqlInsert = sqlInsert & ",VendorAddress_Addr4"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Addr4"
                        End If
                        If purchaseOrder.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", purchaseOrder.VendorAddress_Addr5)
                            sqlInsert = sqlInsert & ",VendorAddress_Addr5"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Addr5"
                        End If
                        If purchaseOrder.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", purchaseOrder.VendorAddress_City)
                            sqlInsert = sqlInsert & ",VendorAddress_City"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_City"
                        End If
                        If purchaseOrder.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", purchaseOrder.VendorAddress_State)
                            sqlInsert = sqlInsert & ",VendorAddress_State"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_State"
                        End If
                        If purchaseOrder.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", purchaseOrder.VendorAddress_PostalCode)
                            sqlInsert = sqlInsert & ",VendorAddress_PostalCode"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_PostalCode"
                        End If
                        If purchaseOrder.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", purchaseOrder.VendorAddress_Country)
                            sqlInsert = sqlInsert & ",VendorAddress_Country"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Country"
                        End If
                        If purchaseOrder.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", purchaseOrder.VendorAddress_Note)
                            sqlInsert = sqlInsert & ",VendorAddress_Note"
                            sqlInsertValues = sqlInsertValues & ",@VendorAddress_Note"
                        End If
                        ' The ship address block works the same way. Together, the two address
                        ' blocks add anywhere from zero to twenty columns.
                        If purchaseOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", purchaseOrder.ShipAddress_Addr1)
                            sqlInsert = sqlInsert & ",ShipAddress_Addr1"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Addr1"
                        End If
                        If purchaseOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", purchaseOrder.ShipAddress_Addr2)
                            sqlInsert = sqlInsert & ",ShipAddress_Addr2"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Addr2"
                        End If
                        If purchaseOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", purchaseOrder.ShipAddress_Addr3)
                            sqlInsert = sqlInsert & ",ShipAddress_Addr3"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Addr3"
                        End If
                        If purchaseOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", purchaseOrder.ShipAddress_Addr4)
                            sqlInsert = sqlInsert & ",ShipAddress_Addr4"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Addr4"
                        End If
                        If purchaseOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", purchaseOrder.ShipAddress_Addr5)
                            sqlInsert = sqlInsert & ",ShipAddress_Addr5"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Addr5"
                        End If
                        If purchaseOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", purchaseOrder.ShipAddress_City)
                            sqlInsert = sqlInsert & ",ShipAddress_City"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_City"
                        End If
                        If purchaseOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", purchaseOrder.ShipAddress_State)
                            sqlInsert = sqlInsert & ",ShipAddress_State"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_State"
                        End If
                        If purchaseOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", purchaseOrder.ShipAddress_PostalCode)
                            sqlInsert = sqlInsert & ",ShipAddress_PostalCode"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_PostalCode"
                        End If
                        If purchaseOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", purchaseOrder.ShipAddress_Country)
                            sqlInsert = sqlInsert & ",ShipAddress_Country"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Country"
                        End If
                        If purchaseOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", purchaseOrder.ShipAddress_Note)
                            sqlInsert = sqlInsert & ",ShipAddress_Note"
                            sqlInsertValues = sqlInsertValues & ",@ShipAddress_Note"
                        End If
                        If purchaseOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", purchaseOrder.TermsRef_ListID)
                            sqlInsert = sqlInsert & ",TermsRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@TermsRef_ListID"
                        End If
                        If purchaseOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", purchaseOrder.TermsRef_FullName)
                            sqlInsert = sqlInsert & ",TermsRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@TermsRef_FullName"
                        End If
                        ' DueDate and ExpectedDate are each listed only when present. If either
                        ' fails to parse, the order ends before the INSERT runs, so no header row
                        ' is created for it.
                        If purchaseOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(purchaseOrder.DueDate))
                            sqlInsert = sqlInsert & ",DueDate"
                            sqlInsertValues = sqlInsertValues & ",@DueDate"
                        End If
                        If purchaseOrder.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(purchaseOrder.ExpectedDate))
                            sqlInsert = sqlInsert & ",ExpectedDate"
                            sqlInsertValues = sqlInsertValues & ",@ExpectedDate"
                        End If
                        If purchaseOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", purchaseOrder.ShipMethodRef_ListID)
                            sqlInsert = sqlInsert & ",ShipMethodRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@ShipMethodRef_ListID"
                        End If
                        If purchaseOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", purchaseOrder.ShipMethodRef_FullName)
                            sqlInsert = sqlInsert & ",ShipMethodRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@ShipMethodRef_FullName"
                        End If
                        ' FOB, like every text field in this branch except the custom fields, is
                        ' either listed with its exact value or left out. It is never sent as NULL
                        ' here.
                        If purchaseOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", purchaseOrder.FOB)
                            sqlInsert = sqlInsert & ",FOB"
                            sqlInsertValues = sqlInsertValues & ",@FOB"
                        End If
                        If purchaseOrder.TotalAmount <> "" Then
                            ' Decimal fields use the same current-culture conversion as the UPDATE
                            ' branch.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrder.TotalAmount))
                            sqlInsert = sqlInsert & ",TotalAmount"
                            sqlInsertValues = sqlInsertValues & ",@TotalAmount"
                        End If
                        ' The currency columns are listed only when present, the same rule the
                        ' UPDATE branch uses for them.
                        If purchaseOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", purchaseOrder.CurrencyRef_ListID)
                            sqlInsert = sqlInsert & ",CurrencyRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@CurrencyRef_ListID"
                        End If
                        If purchaseOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", purchaseOrder.CurrencyRef_FullName)
                            sqlInsert = sqlInsert & ",CurrencyRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@CurrencyRef_FullName"
                        End If
                        If purchaseOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(purchaseOrder.ExchangeRate))
                            sqlInsert = sqlInsert & ",ExchangeRate"
                            sqlInsertValues = sqlInsertValues & ",@ExchangeRate"
                        End If
                        If purchaseOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(purchaseOrder.TotalAmountInHomeCurrency))
                            sqlInsert = sqlInsert & ",TotalAmountInHomeCurrency"
                            sqlInsertValues = sqlInsertValues & ",@TotalAmountInHomeCurrency"
                        End If
                        ' Memo and VendorMsg are left out when empty, while the UPDATE branch
                        ' sends NULL for them. What an inserted row holds for them then comes from
                        ' the column defaults.
                        If purchaseOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", purchaseOrder.Memo)
                            sqlInsert = sqlInsert & ",Memo"
                            sqlInsertValues = sqlInsertValues & ",@Memo"
                        End If
                        If purchaseOrder.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", purchaseOrder.VendorMsg)
                            sqlInsert = sqlInsert & ",VendorMsg"
                            sqlInsertValues = sqlInsertValues & ",@VendorMsg"
                        End If
                        If purchaseOrder.IsToBePrinted <> "" Then
                            ' Boolean fields take only "true" or "false". Anything else throws and
                            ' ends this order in the Catch.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(purchaseOrder.IsToBePrinted))
                            sqlInsert = sqlInsert & ",IsToBePrinted"
                            sqlInsertValues = sqlInsertValues & ",@IsToBePrinted"
                        End If
                        ' The print, email and tax flags are each listed only when present. An
                        ' order inserted without IsToBeEmailed gets that column's default rather
                        ' than False.
                        If purchaseOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(purchaseOrder.IsToBeEmailed))
                            sqlInsert = sqlInsert & ",IsToBeEmailed"
                            sqlInsertValues = sqlInsertValues & ",@IsToBeEmailed"
                        End If
                        If purchaseOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(purchaseOrder.IsTaxIncluded))
                            sqlInsert = sqlInsert & ",IsTaxIncluded"
                            sqlInsertValues = sqlInsertValues & ",@IsTaxIncluded"
                        End If
                        If purchaseOrder.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrder.SalesTaxCodeRef_ListID)
                            sqlInsert = sqlInsert & ",SalesTaxCodeRef_ListID"
                            sqlInsertValues = sqlInsertValues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If purchaseOrder.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrder.SalesTaxCodeRef_FullName)
                            sqlInsert = sqlInsert & ",SalesTaxCodeRef_FullName"
                            sqlInsertValues = sqlInsertValues & ",@SalesTaxCodeRef_FullName"
                        End If
                        If purchaseOrder.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", purchaseOrder.Other1)
                            sqlInsert = sqlInsert & ",Other1"
                            sqlInsertValues = sqlInsertValues & ",@Other1"
                        End If
                        If purchaseOrder.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", purchaseOrder.Other2)
                            sqlInsert = sqlInsert & ",Other2"
                            sqlInsertValues = sqlInsertValues & ",@Other2"
                        End If
                        If purchaseOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrder.IsManuallyClosed))
                            sqlInsert = sqlInsert & ",IsManuallyClosed"
                            sqlInsertValues = sqlInsertValues & ",@IsManuallyClosed"
                        End If
                        If purchaseOrder.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(purchaseOrder.IsFullyReceived))
                            sqlInsert = sqlInsert & ",IsFullyReceived"
                            sqlInsertValues = sqlInsertValues & ",@IsFullyReceived"
                        End If
                        ' ExternalGUID is inserted as text and is not checked as a GUID, just as
                        ' in the UPDATE branch.
                        If purchaseOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", purchaseOrder.ExternalGUID)
                            sqlInsert = sqlInsert & ",ExternalGUID"
                            sqlInsertValues = sqlInsertValues & ",@ExternalGUID"
                        End If
                        'CustomField1
                        If purchaseOrder.CustomField1 <> "" Then
                            ' The custom fields are the only columns always present in the INSERT.
                            ' Each is sent as NULL when empty, which matches the UPDATE branch.
                            .Parameters.AddWithValue("@CustomField1", purchaseOrder.CustomField1)
                        Else
                            ' An empty custom field is bound as DBNull here. The new row gets NULL
                            ' even if the table defines a different default for that column.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The custom column names are appended outside the If/Else, so all fifteen
                        ' appear in every header INSERT. An order with only TxnID set lists
                        ' sixteen columns.
                        sqlInsert = sqlInsert & ",CustomField1"
                        sqlInsertValues = sqlInsertValues & ",@CustomField1"
                        'CustomField2
                        If purchaseOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", purchaseOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField2"
                        sqlInsertValues = sqlInsertValues & ",@CustomField2"
                        'CustomField3
                        If purchaseOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", purchaseOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField3"
                        sqlInsertValues = sqlInsertValues & ",@CustomField3"
                        'CustomField4
                        If purchaseOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", purchaseOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField4"
                        sqlInsertValues = sqlInsertValues & ",@CustomField4"
                        'CustomField5
                        If purchaseOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", purchaseOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField5"
                        sqlInsertValues = sqlInsertValues & ",@CustomField5"
                        'CustomField6
                        If purchaseOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", purchaseOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField6"
                        sqlInsertValues = sqlInsertValues & ",@CustomField6"
                        'CustomField7
                        If purchaseOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", purchaseOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField7"
                        sqlInsertValues = sqlInsertValues & ",@CustomField7"
                        'CustomField8
                        If purchaseOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", purchaseOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField8"
                        sqlInsertValues = sqlInsertValues & ",@CustomField8"
                        'CustomField9
                        If purchaseOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", purchaseOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField9"
                        sqlInsertValues = sqlInsertValues & ",@CustomField9"
                        'CustomField10
                        If purchaseOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", purchaseOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField10"
                        sqlInsertValues = sqlInsertValues & ",@CustomField10"
                        'CustomField11
                        If purchaseOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", purchaseOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField11"
                        sqlInsertValues = sqlInsertValues & ",@CustomField11"
                        'CustomField12
                        If purchaseOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", purchaseOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField12"
                        sqlInsertValues = sqlInsertValues & ",@CustomField12"
                        'CustomField13
                        If purchaseOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", purchaseOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField13"
                        sqlInsertValues = sqlInsertValues & ",@CustomField13"
                        'CustomField14
                        If purchaseOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", purchaseOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField14"
                        sqlInsertValues = sqlInsertValues & ",@CustomField14"
                        'CustomField15
                        If purchaseOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", purchaseOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlInsert = sqlInsert & ",CustomField15"
                        sqlInsertValues = sqlInsertValues & ",@CustomField15"

                        ' UserData is the last column, and it is only listed when non-empty.
                        If purchaseOrder.UserData <> "" Then
                            ' UserData is the only field after the custom fields. When present, it
                            ' is the last column and the last placeholder.
                            .Parameters.AddWithValue("@UserData", purchaseOrder.UserData)
                            sqlInsert = sqlInsert & ",UserData"
                            sqlInsertValues = sqlInsertValues & ",@UserData"
                        End If

                        ' For example, an order with only TxnID and TimeCreated set gives "INSERT
                        ' INTO purchaseorder ( TxnID,TimeCreated,CustomField1,...,CustomField15 )
                        ' VALUES ( @TxnID,@TimeCreated,@CustomField1,...,@CustomField15 )".
                        sql = sql & sqlInsert & " ) VALUES ( " & sqlInsertValues & " )"

                        ' The header INSERT runs on the same oConnMySQL as the COUNT(*) query, so
                        ' later queries in this method see the new row. If the list holds the same
                        ' TxnID twice and the check runs, the first copy is inserted, and the
                        ' second finds a count of 1 and updates that row.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' A duplicate key or any other MySQL error thrown here goes to the Catch.
                    ' gRowsAdded is then not raised for this order.
                    commandMySQL.ExecuteNonQuery()
                    ' Dispose follows only a successful INSERT. After a failure, the command is
                    ' left for the next New to replace.
                    commandMySQL.Dispose()

                    ' Counts only INSERT statements that completed.
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Progress counts added plus updated headers against gtotalRecord. For example, 3
                ' inserts and 2 updates with gtotalRecord 10 report (5, 10). Failed orders are not
                ' counted, so the first number can end below gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Child totals are added only after the header statement succeeded. The child
                ' passes below still walk every order in the list, including those whose header
                ' failed.
                qlinkTxnRecordcount = qlinkTxnRecordcount + purchaseOrder.linkedTxnList.Count
                ' For example, headers that succeed holding 4, 0 and 1 top-level lines leave
                ' qrecordcountLineRet at 5 when the line-item pass starts.
                qrecordcountLineRet = qrecordcountLineRet + purchaseOrder.purchaseOrderLineRetList.Count
                ' Group totals count groups only. Member lines inside groups add nothing to any of
                ' the three totals.
                qrecordcountLineGroupRet = qrecordcountLineGroupRet + purchaseOrder.purchaseOrderLineGroupRetList.Count

            Catch ex As Exception
                ' The log line holds the order's TxnID and the SQL text. The text carries only
                ' @names, so parameter values do not appear in it.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrder.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                ' One error is recorded per failed order, and the loop continues with the next
                ' order.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        'LinkTxn
        If gSupportSubTablesPopulate Then
            ' The LinkedTxn pass starts only after every header has been handled. It is the first
            ' of three child passes, each a full walk of the list.
            For Each purchaseOrder As PurchaseOrder In _purchaseOrderList
                ' An order with no linked transactions is skipped entirely. Its delete never runs,
                ' so any linkedtxnret rows already stored for it stay.
                If purchaseOrder.linkedTxnList.Count > 0 Then
                    ' Each order's linked rows get their own Try. A failure ends this order's
                    ' linked transactions only, and the pass moves on to the next order.
                    Try
                        ' Cancellation is checked only for orders that have child rows. A run of
                        ' orders without children passes no check.
                        If gCancel = True Then
                            ' A cancel here raises CancelEvent and leaves the method. The
                            ' line-item and group passes never start, and neither do the linked
                            ' transactions of orders not yet reached in this pass.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete subtable
                        DeleteChildRecordFromDB("linkedtxnret", purchaseOrder.TxnID)

                        ' By this point the stored linkedtxnret rows for this order have been
                        ' deleted. The inserts below replace them, so a second run does not
                        ' duplicate rows. If an insert fails, the rows deleted stay deleted and
                        ' only the inserts that ran before it remain.
                        RaiseEvent ChildTableEvent("LinkedTxn")

                        ' ChildTableEvent and StatusEvent use the names "LinkedTxn",
                        ' "PurchaseOrderLineRet" and "PurchaseOrderLineGroupRet", not the
                        ' lowercase MySQL table names used in the SQL. A listener matching on them
                        ' must use these forms.
                        RaiseEvent StatusEvent("Sending to database: " & "LinkedTxn")

                        ' The per-order counter restarts for each order, while the denominator is
                        ' the total built up during the header loop.
                        Dim linkedTxnCount As Int64 = 0


                        ' Rows are inserted in list order. Only SeqNum, when it is not -1, records
                        ' a position in the stored row.
                        For Each linkedTxn As LinkedTxn In purchaseOrder.linkedTxnList

                            ' The counter restarts at 0 for each order. With orders holding 2 and
                            ' 3 linked transactions and a total of 5, the events are (1,5), (2,5),
                            ' then (1,5), (2,5), (3,5). The first number reaches the total only
                            ' when a single order holds every link.
                            linkedTxnCount = linkedTxnCount + 1

                            RaiseEvent ChildRecordEvent(linkedTxnCount, qlinkTxnRecordcount)

                            ' Both lists are emptied for every linked transaction, so each INSERT
                            ' lists only the fields of its own row.
                            sqlInsert = ""
                            sqlInsertValues = ""

                            ' One INSERT runs per linked transaction. Nothing is batched.
                            sql = "INSERT INTO linkedtxnret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()


                            With commandMySQL
                                .Parameters.Clear()

                                ' This TxnID belongs to the linked transaction, not to the
                                ' purchase order. PARENT_IDKEY is the only other key column
                                ' written for the row.
                                If linkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", linkedTxn.TxnID)
                                    sqlInsert = sqlInsert & "TxnID"
                                    sqlInsertValues = sqlInsertValues & "@TxnID"
                                End If
                                ' TxnType, RefNumber and LinkType are stored as text exactly as
                                ' received, with no check of their values.
                                If linkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", linkedTxn.TxnType)
                                    sqlInsert = sqlInsert & ",TxnType"
                                    sqlInsertValues = sqlInsertValues & ",@TxnType"
                                End If
                                If linkedTxn.TxnDate <> "" Then
                                    ' A linked transaction's date uses the same current-culture
                                    ' parse as the header dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxn.TxnDate))
                                    sqlInsert = sqlInsert & ",TxnDate"
                                    sqlInsertValues = sqlInsertValues & ",@TxnDate"
                                End If
                                If linkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", linkedTxn.RefNumber)
                                    sqlInsert = sqlInsert & ",RefNumber"
                                    sqlInsertValues = sqlInsertValues & ",@RefNumber"
                                End If
                                If linkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", linkedTxn.LinkType)
                                    sqlInsert = sqlInsert & ",LinkType"
                                    sqlInsertValues = sqlInsertValues & ",@LinkType"
                                End If
                                If linkedTxn.Amount <> "" Then
                                    ' Amount becomes a decimal, and an unreadable amount throws
                                    ' into this order's Catch.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxn.Amount))
                                    sqlInsert = sqlInsert & ",Amount"
                                    sqlInsertValues = sqlInsertValues & ",@Amount"
                                End If
                                ' The row's link to its purchase order comes only from
                                ' PARENT_IDKEY as carried on the linkedTxn object. This method
                                ' never copies purchaseOrder.TxnID into it, so a linked
                                ' transaction with an empty PARENT_IDKEY is written without that
                                ' column.
                                If linkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxn.PARENT_IDKEY)
                                    sqlInsert = sqlInsert & ",PARENT_IDKEY"
                                    sqlInsertValues = sqlInsertValues & ",@PARENT_IDKEY"
                                End If
                                ' -1 is the marker for "no sequence number". Any other value is
                                ' written as its text form, so 3 is sent as "3".
                                If linkedTxn.SeqNum <> -1 Then
                                    'not a normal column 
                                    .Parameters.AddWithValue("@SeqNum", linkedTxn.SeqNum.ToString)
                                    sqlInsert = sqlInsert & ",SeqNum"
                                    sqlInsertValues = sqlInsertValues & ",@SeqNum"
                                End If

                                ' For example, a link with TxnID, TxnType and SeqNum gives "INSERT
                                ' INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@SeqNum )".
                                sql = sql & sqlInsert & " ) VALUES ( " & sqlInsertValues & " )"

                                ' Every child INSERT uses the same shared connection as the
                                ' headers, so oConnMySQL has to stay open through all three
                                ' passes.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        ' An empty table name tells the caller this order's linked rows are done.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log shows the order's TxnID, not the failing child's. Linked
                        ' transactions after the failing one are not written for this order.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrder.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                        ' Each order adds at most one error per pass, because the first failure
                        ' ends that order's child loop. For a failed order, the closing
                        ' ChildTableEvent("") is not raised, so a listener sees its table-name
                        ' event without the empty one that normally follows.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            'PurchaseOrderLineRet
            For Each purchaseOrder As PurchaseOrder In _purchaseOrderList
                ' As with linked transactions, an order without line items is skipped, and its
                ' stored purchaseorderlineret rows are not deleted.
                If purchaseOrder.purchaseOrderLineRetList.Count > 0 Then
                    ' The line-item pass begins only after every order's linked transactions are
                    ' done. Linked rows for all orders are therefore written before any line item.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete subtable
                        DeleteChildRecordFromDB("purchaseorderlineret", purchaseOrder.TxnID)

                        ' The order's stored line items have already been deleted by TxnID at this
                        ' point, so the inserts below are a full replacement.
                        RaiseEvent ChildTableEvent("PurchaseOrderLineRet")

                        RaiseEvent StatusEvent("Sending to database: " & "PurchaseOrderLineRet")

                        ' The line counter restarts for each order, while its denominator covers
                        ' every header that succeeded, as in the linked pass.
                        Dim purchaseOrderLineRetCount As Int64 = 0

                        ' Lines are inserted in list order. When SeqNum is set, it records that
                        ' position in the row.
                        For Each purchaseOrderLineRet As PurchaseOrderLineRet In purchaseOrder.purchaseOrderLineRetList
                            purchaseOrderLineRetCount = purchaseOrderLineRetCount + 1

                            RaiseEvent ChildRecordEvent(purchaseOrderLineRetCount, qrecordcountLineRet)

                            sqlInsert = ""
                            sqlInsertValues = ""

                            sql = "INSERT INTO purchaseorderlineret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()

                            With commandMySQL
                                .Parameters.Clear()

                                ' Top-level lines and group member lines go to the same
                                ' purchaseorderlineret table. In this method, rows from this pass
                                ' differ from member lines only in what their own objects carry in
                                ' GroupPARENT_IDKEY and PARENT_IDKEY.
                                If purchaseOrderLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineRet.TxnLineID)
                                    sqlInsert = sqlInsert & "TxnLineID"
                                    sqlInsertValues = sqlInsertValues & "@TxnLineID"
                                End If
                                If purchaseOrderLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", purchaseOrderLineRet.ItemRef_ListID)
                                    sqlInsert = sqlInsert & ",ItemRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@ItemRef_ListID"
                                End If
                                If purchaseOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", purchaseOrderLineRet.ItemRef_FullName)
                                    sqlInsert = sqlInsert & ",ItemRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@ItemRef_FullName"
                                End If
                                If purchaseOrderLineRet.ManufacturerPartNumber <> "" Then
                                    .Parameters.AddWithValue("@ManufacturerPartNumber", purchaseOrderLineRet.ManufacturerPartNumber)
                                    sqlInsert = sqlInsert & ",ManufacturerPartNumber"
                                    sqlInsertValues = sqlInsertValues & ",@ManufacturerPartNumber"
                                End If
                                ' The Desc property is stored in the Description column under the
                                ' parameter @Description.
                                If purchaseOrderLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", purchaseOrderLineRet.Desc)
                                    sqlInsert = sqlInsert & ",Description"
                                    sqlInsertValues = sqlInsertValues & ",@Description"
                                End If
                                If purchaseOrderLineRet.Quantity <> "" Then
                                    ' Quantity uses the current-culture decimal conversion. A
                                    ' value such as "2.5" is stored as 2.5 under a culture that
                                    ' uses a point.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineRet.Quantity))
                                    sqlInsert = sqlInsert & ",Quantity"
                                    sqlInsertValues = sqlInsertValues & ",@Quantity"
                                End If
                                If purchaseOrderLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", purchaseOrderLineRet.UnitOfMeasure)
                                    sqlInsert = sqlInsert & ",UnitOfMeasure"
                                    sqlInsertValues = sqlInsertValues & ",@UnitOfMeasure"
                                End If
                                If purchaseOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", purchaseOrderLineRet.OverrideUOMSetRef_ListID)
                                    sqlInsert = sqlInsert & ",OverrideUOMSetRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If purchaseOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", purchaseOrderLineRet.OverrideUOMSetRef_FullName)
                                    sqlInsert = sqlInsert & ",OverrideUOMSetRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' A rate holding "%" is stored as the text itself. For example,
                                ' "10%" is written unchanged, while "12.50" is converted to the
                                ' decimal 12.50.
                                If purchaseOrderLineRet.Rate <> "" Then
                                    If purchaseOrderLineRet.Rate.Contains("%") Then
                                        ' The text with "%" is bound as a String and the other
                                        ' case as a Decimal. The same @Rate parameter name
                                        ' therefore carries different .NET types from one line to
                                        ' the next.
                                        .Parameters.AddWithValue("@Rate", purchaseOrderLineRet.Rate)
                                    Else
                                        ' A rate without "%" that is not a number, such as "n/a",
                                        ' throws FormatException here. That ends this order's
                                        ' remaining lines in the Catch.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(purchaseOrderLineRet.Rate))
                                    End If
                                    sqlInsert = sqlInsert & ",Rate"
                                    sqlInsertValues = sqlInsertValues & ",@Rate"
                                End If
                                If purchaseOrderLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrderLineRet.ClassRef_ListID)
                                    sqlInsert = sqlInsert & ",ClassRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@ClassRef_ListID"
                                End If
                                If purchaseOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrderLineRet.ClassRef_FullName)
                                    sqlInsert = sqlInsert & ",ClassRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@ClassRef_FullName"
                                End If
                                ' Amount is converted like Quantity. A line whose Amount is empty
                                ' is inserted without that column rather than with zero.
                                If purchaseOrderLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(purchaseOrderLineRet.Amount))
                                    sqlInsert = sqlInsert & ",Amount"
                                    sqlInsertValues = sqlInsertValues & ",@Amount"
                                End If
                                ' The customer reference is listed only when present. Lines with
                                ' no customer leave both customer columns to their defaults.
                                If purchaseOrderLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", purchaseOrderLineRet.CustomerRef_ListID)
                                    sqlInsert = sqlInsert & ",CustomerRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@CustomerRef_ListID"
                                End If
                                If purchaseOrderLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", purchaseOrderLineRet.CustomerRef_FullName)
                                    sqlInsert = sqlInsert & ",CustomerRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@CustomerRef_FullName"
                                End If
                                If purchaseOrderLineRet.ServiceDate <> "" Then
                                    ' ServiceDate uses the same date parse as the header dates.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineRet.ServiceDate))
                                    sqlInsert = sqlInsert & ",ServiceDate"
                                    sqlInsertValues = sqlInsertValues & ",@ServiceDate"
                                End If
                                If purchaseOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrderLineRet.SalesTaxCodeRef_ListID)
                                    sqlInsert = sqlInsert & ",SalesTaxCodeRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If purchaseOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrderLineRet.SalesTaxCodeRef_FullName)
                                    sqlInsert = sqlInsert & ",SalesTaxCodeRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' ReceivedQuantity and UnbilledQuantity, further down, are
                                ' decimals like Quantity.
                                If purchaseOrderLineRet.ReceivedQuantity <> "" Then
                                    ' Quantity, ReceivedQuantity and UnbilledQuantity are
                                    ' converted independently. A line with Quantity "5" and
                                    ' ReceivedQuantity "2" stores both values, and nothing here
                                    ' compares them.
                                    .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(purchaseOrderLineRet.ReceivedQuantity))
                                    sqlInsert = sqlInsert & ",ReceivedQuantity"
                                    sqlInsertValues = sqlInsertValues & ",@ReceivedQuantity"
                                End If
                                If purchaseOrderLineRet.IsBilled <> "" Then
                                    ' IsBilled accepts only "true" or "false". Anything else
                                    ' throws into this order's Catch.
                                    .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(purchaseOrderLineRet.IsBilled))
                                    sqlInsert = sqlInsert & ",IsBilled"
                                    sqlInsertValues = sqlInsertValues & ",@IsBilled"
                                End If
                                If purchaseOrderLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", purchaseOrderLineRet.Other1)
                                    sqlInsert = sqlInsert & ",Other1"
                                    sqlInsertValues = sqlInsertValues & ",@Other1"
                                End If
                                If purchaseOrderLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", purchaseOrderLineRet.Other2)
                                    sqlInsert = sqlInsert & ",Other2"
                                    sqlInsertValues = sqlInsertValues & ",@Other2"
                                End If
                                ' The line-level IsManuallyClosed is separate from the header flag
                                ' of the same name. Each is written from its own object, in its
                                ' own table.
                                If purchaseOrderLineRet.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrderLineRet.IsManuallyClosed))
                                    sqlInsert = sqlInsert & ",IsManuallyClosed"
                                    sqlInsertValues = sqlInsertValues & ",@IsManuallyClosed"
                                End If
                                If purchaseOrderLineRet.UnbilledQuantity <> "" Then
                                    .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(purchaseOrderLineRet.UnbilledQuantity))
                                    sqlInsert = sqlInsert & ",UnbilledQuantity"
                                    sqlInsertValues = sqlInsertValues & ",@UnbilledQuantity"
                                End If
                                If purchaseOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrderLineRet.InvSiteLocRef_ListID)
                                    sqlInsert = sqlInsert & ",InvSiteLocRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@InvSiteLocRef_ListID"
                                End If
                                If purchaseOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrderLineRet.InvSiteLocRef_FullName)
                                    sqlInsert = sqlInsert & ",InvSiteLocRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@InvSiteLocRef_FullName"
                                End If
                                ' The fifteen custom fields are always listed, with NULL when
                                ' empty, just as on the header.
                                If purchaseOrderLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", purchaseOrderLineRet.CustomField1)
                                Else
                                    ' Empty custom fields on a line are sent as NULL, so every
                                    ' line row lists at least the fifteen custom columns.
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField1"
                                sqlInsertValues = sqlInsertValues & ",@CustomField1"
                                If purchaseOrderLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseOrderLineRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField2"
                                sqlInsertValues = sqlInsertValues & ",@CustomField2"
                                If purchaseOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseOrderLineRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField3"
                                sqlInsertValues = sqlInsertValues & ",@CustomField3"
                                If purchaseOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseOrderLineRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField4"
                                sqlInsertValues = sqlInsertValues & ",@CustomField4"
                                If purchaseOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseOrderLineRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField5"
                                sqlInsertValues = sqlInsertValues & ",@CustomField5"
                                If purchaseOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseOrderLineRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField6"
                                sqlInsertValues = sqlInsertValues & ",@CustomField6"
                                If purchaseOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseOrderLineRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField7"
                                sqlInsertValues = sqlInsertValues & ",@CustomField7"
                                If purchaseOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseOrderLineRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField8"
                                sqlInsertValues = sqlInsertValues & ",@CustomField8"
                                If purchaseOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseOrderLineRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField9"
                                sqlInsertValues = sqlInsertValues & ",@CustomField9"
                                If purchaseOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseOrderLineRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField10"
                                sqlInsertValues = sqlInsertValues & ",@CustomField10"
                                If purchaseOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseOrderLineRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField11"
                                sqlInsertValues = sqlInsertValues & ",@CustomField11"
                                If purchaseOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseOrderLineRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField12"
                                sqlInsertValues = sqlInsertValues & ",@CustomField12"
                                If purchaseOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseOrderLineRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField13"
                                sqlInsertValues = sqlInsertValues & ",@CustomField13"
                                If purchaseOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseOrderLineRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField14"
                                sqlInsertValues = sqlInsertValues & ",@CustomField14"
                                If purchaseOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseOrderLineRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField15"
                                sqlInsertValues = sqlInsertValues & ",@CustomField15"
                                ' PARENT_IDKEY is taken from the line object, not from
                                ' purchaseOrder.TxnID. The row's link to its order therefore
                                ' depends on that value being filled in on the object before this
                                ' method runs.
                                If purchaseOrderLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineRet.PARENT_IDKEY)
                                    sqlInsert = sqlInsert & ",PARENT_IDKEY"
                                    sqlInsertValues = sqlInsertValues & ",@PARENT_IDKEY"
                                End If
                                ' The group pass below writes its member lines into this same
                                ' table, also with GroupPARENT_IDKEY when that is set.
                                If purchaseOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' For a top-level line, GroupPARENT_IDKEY is written only when
                                    ' the object carries a value. Member lines fill the same
                                    ' column from their own objects in the group pass.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineRet.GroupPARENT_IDKEY)
                                    sqlInsert = sqlInsert & ",GroupPARENT_IDKEY"
                                    sqlInsertValues = sqlInsertValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' The same -1 marker as for linked transactions.
                                If purchaseOrderLineRet.SeqNum <> -1 Then
                                    'not a normal column 
                                    .Parameters.AddWithValue("@SeqNum", purchaseOrderLineRet.SeqNum.ToString)
                                    sqlInsert = sqlInsert & ",SeqNum"
                                    sqlInsertValues = sqlInsertValues & ",@SeqNum"
                                End If

                                ' For example, a line with TxnLineID, ItemRef_ListID and Quantity
                                ' gives "INSERT INTO purchaseorderlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity,CustomField1,...,CustomField15
                                ' ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity,@CustomField1,...,@CustomField15
                                ' )".
                                sql = sql & sqlInsert & " ) VALUES ( " & sqlInsertValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        ' Signals that this order's line items are finished.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A failure stops the remaining line items of this order only. The next
                        ' order is still processed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrder.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

            'PurchaseOrderLineGroupRet
            For Each purchaseOrder As PurchaseOrder In _purchaseOrderList
                ' The group pass writes to two tables: the group row, then each member line into
                ' purchaseorderlineret.
                If purchaseOrder.purchaseOrderLineGroupRetList.Count > 0 Then
                    ' This pass runs after the line-item pass. The member lines it inserts into
                    ' purchaseorderlineret are therefore written after that pass's delete for the
                    ' order, so that delete cannot remove them in this run.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'delete subtable
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", purchaseOrder.TxnID)

                        ' This order's stored group rows were deleted by TxnID just before this
                        ' event.
                        RaiseEvent ChildTableEvent("PurchaseOrderLineGroupRet")

                        RaiseEvent StatusEvent("Sending to database: " & "PurchaseOrderLineGroupRet")

                        Dim purchaseOrderLineGroupRetCount As Int64 = 0

                        ' This counter counts group rows and their member lines together. For
                        ' example, 2 groups of 3 lines each bring it to 8.
                        For Each purchaseOrderLineGroupRet As PurchaseOrderLineGroupRet In purchaseOrder.purchaseOrderLineGroupRetList
                            ' For an order with one group of 2 member lines, with a top-level line
                            ' total of 4 and a group total of 1, the events are (1,1) for the
                            ' group row and then (2,4) and (3,4) for its members.
                            purchaseOrderLineGroupRetCount = purchaseOrderLineGroupRetCount + 1
                            ' The denominator here is the group total, while member lines further
                            ' down report against the line-item total.
                            RaiseEvent ChildRecordEvent(purchaseOrderLineGroupRetCount, qrecordcountLineGroupRet)

                            sqlInsert = ""
                            sqlInsertValues = ""

                            ' Group rows go to their own table, purchaseorderlinegroupret. Only
                            ' their member lines go to purchaseorderlineret.
                            sql = "INSERT INTO purchaseorderlinegroupret ( "

                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()


                            With commandMySQL
                                .Parameters.Clear()

                                ' A group row has its own TxnLineID, and the member-line delete
                                ' below uses that value.
                                If purchaseOrderLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineGroupRet.TxnLineID)
                                    sqlInsert = sqlInsert & "TxnLineID"
                                    sqlInsertValues = sqlInsertValues & "@TxnLineID"
                                End If
                                ' The two halves of ItemGroupRef are tested independently, like
                                ' the line references, so either half can be stored without the
                                ' other.
                                If purchaseOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", purchaseOrderLineGroupRet.ItemGroupRef_ListID)
                                    sqlInsert = sqlInsert & ",ItemGroupRef_ListID"
                                    sqlInsertValues = sqlInsertValues & ",@ItemGroupRef_ListID"
                                End If
                                If purchaseOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", purchaseOrderLineGroupRet.ItemGroupRef_FullName)
                                    sqlInsert = sqlInsert & ",ItemGroupRef_FullName"
                                    sqlInsertValues = sqlInsertValues & ",@ItemGroupRef_FullName"
                                End If
                                If purchaseOrderLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", purchaseOrderLineGroupRet.Desc)
                                    sqlInsert = sqlInsert & ",Description"
                                    sqlInsertValues = sqlInsertValues & ",@Description"
                                End If
                                If purchaseOrderLineGroupRet.Quantity <> "" Then
                                    ' Quantity and TotalAmount are decimals with the same
                                    ' culture-dependent parse as elsewhere.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineGroupRet.Quantity))
                                    sqlInsert = sqlInsert & ",Quantity"
                                    sqlInsertValues = sqlInsertValues & ",@Quantity"
                                End If
                                If purchaseOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup accepts only "true" or "false".
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(purchaseOrderLineGroupRet.IsPrintItemsInGroup))
                                    sqlInsert = sqlInsert & ",IsPrintItemsInGroup"
                                    sqlInsertValues = sqlInsertValues & ",@IsPrintItemsInGroup"
                                End If
                                If purchaseOrderLineGroupRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrderLineGroupRet.TotalAmount))
                                    sqlInsert = sqlInsert & ",TotalAmount"
                                    sqlInsertValues = sqlInsertValues & ",@TotalAmount"
                                End If
                                ' ServiceDate on the group row is written only when present.
                                ' Member lines carry their own ServiceDate, which is handled
                                ' separately.
                                If purchaseOrderLineGroupRet.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineGroupRet.ServiceDate))
                                    sqlInsert = sqlInsert & ",ServiceDate"
                                    sqlInsertValues = sqlInsertValues & ",@ServiceDate"
                                End If

                                ' Custom fields are always listed, with NULL when empty, like
                                ' every other table in this method.
                                If purchaseOrderLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", purchaseOrderLineGroupRet.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField1"
                                sqlInsertValues = sqlInsertValues & ",@CustomField1"
                                'CustomField2
                                If purchaseOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseOrderLineGroupRet.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField2"
                                sqlInsertValues = sqlInsertValues & ",@CustomField2"
                                'CustomField3
                                If purchaseOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseOrderLineGroupRet.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField3"
                                sqlInsertValues = sqlInsertValues & ",@CustomField3"
                                'CustomField4
                                If purchaseOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseOrderLineGroupRet.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField4"
                                sqlInsertValues = sqlInsertValues & ",@CustomField4"
                                'CustomField5
                                If purchaseOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseOrderLineGroupRet.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField5"
                                sqlInsertValues = sqlInsertValues & ",@CustomField5"
                                'CustomField6
                                If purchaseOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseOrderLineGroupRet.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField6"
                                sqlInsertValues = sqlInsertValues & ",@CustomField6"
                                'CustomField7
                                If purchaseOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseOrderLineGroupRet.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField7"
                                sqlInsertValues = sqlInsertValues & ",@CustomField7"
                                'CustomField8
                                If purchaseOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseOrderLineGroupRet.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField8"
                                sqlInsertValues = sqlInsertValues & ",@CustomField8"
                                'CustomField9
                                If purchaseOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseOrderLineGroupRet.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField9"
                                sqlInsertValues = sqlInsertValues & ",@CustomField9"
                                'CustomField10
                                If purchaseOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseOrderLineGroupRet.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField10"
                                sqlInsertValues = sqlInsertValues & ",@CustomField10"
                                'CustomField11
                                If purchaseOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseOrderLineGroupRet.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField11"
                                sqlInsertValues = sqlInsertValues & ",@CustomField11"
                                'CustomField12
                                If purchaseOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseOrderLineGroupRet.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField12"
                                sqlInsertValues = sqlInsertValues & ",@CustomField12"
                                'CustomField13
                                If purchaseOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseOrderLineGroupRet.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField13"
                                sqlInsertValues = sqlInsertValues & ",@CustomField13"
                                'CustomField14
                                If purchaseOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseOrderLineGroupRet.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField14"
                                sqlInsertValues = sqlInsertValues & ",@CustomField14"
                                'CustomField15
                                If purchaseOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseOrderLineGroupRet.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                sqlInsert = sqlInsert & ",CustomField15"
                                sqlInsertValues = sqlInsertValues & ",@CustomField15"
                                ' PARENT_IDKEY and GroupPARENT_IDKEY on the group row come from
                                ' the group object itself, not from the order, just as on lines.
                                If purchaseOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineGroupRet.PARENT_IDKEY)
                                    sqlInsert = sqlInsert & ",PARENT_IDKEY"
                                    sqlInsertValues = sqlInsertValues & ",@PARENT_IDKEY"
                                End If
                                If purchaseOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineGroupRet.GroupPARENT_IDKEY)
                                    sqlInsert = sqlInsert & ",GroupPARENT_IDKEY"
                                    sqlInsertValues = sqlInsertValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' The same -1 marker as on the other child tables.
                                If purchaseOrderLineGroupRet.SeqNum <> -1 Then
                                    'not a normal column 
                                    .Parameters.AddWithValue("@SeqNum", purchaseOrderLineGroupRet.SeqNum.ToString)
                                    sqlInsert = sqlInsert & ",SeqNum"
                                    sqlInsertValues = sqlInsertValues & ",@SeqNum"
                                End If

                                ' The group row gets its own INSERT before any of its member
                                ' lines.
                                sql = sql & sqlInsert & " ) VALUES ( " & sqlInsertValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' The group row is committed before its member lines are written. If a
                            ' member line fails, the group row remains.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                            'delete subtable
                            DeleteChildGroupRecordFromDB("purchaseorderlineret", purchaseOrderLineGroupRet.TxnLineID)
                            ' The stored member lines of this group have just been deleted by the
                            ' group's TxnLineID. That delete runs even when the group has no
                            ' member lines, so such a group ends up with none stored.
                            For Each purchaseOrderLineRet As PurchaseOrderLineRet In purchaseOrderLineGroupRet.purchaseOrderLineRetList
                                ' The same counter continues from the group row. Member lines of
                                ' the first group are numbered 2, 3 and so on within the order,
                                ' and the next group row takes the number after its predecessor's
                                ' last member.
                                purchaseOrderLineGroupRetCount = purchaseOrderLineGroupRetCount + 1
                                ' Member lines report progress against the line-item total, not
                                ' the group total.
                                RaiseEvent ChildRecordEvent(purchaseOrderLineGroupRetCount, qrecordcountLineRet)
                                sqlInsert = ""
                                sqlInsertValues = ""

                                ' Member lines use the same column mapping as the line-item pass
                                ' above.
                                sql = "INSERT INTO purchaseorderlineret ( "

                                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()


                                With commandMySQL
                                    .Parameters.Clear()

                                    ' Member lines use the same field-by-field mapping as
                                    ' top-level lines, including the "%" rule for Rate and the
                                    ' fifteen custom columns. A change to one mapping needs the
                                    ' same change in the other.
                                    If purchaseOrderLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineRet.TxnLineID)
                                        sqlInsert = sqlInsert & "TxnLineID"
                                        sqlInsertValues = sqlInsertValues & "@TxnLineID"
                                    End If
                                    If purchaseOrderLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", purchaseOrderLineRet.ItemRef_ListID)
                                        sqlInsert = sqlInsert & ",ItemRef_ListID"
                                        sqlInsertValues = sqlInsertValues & ",@ItemRef_ListID"
                                    End If
                                    If purchaseOrderLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", purchaseOrderLineRet.ItemRef_FullName)
                                        sqlInsert = sqlInsert & ",ItemRef_FullName"
                                        sqlInsertValues = sqlInsertValues & ",@ItemRef_FullName"
                                    End If
                                    If purchaseOrderLineRet.ManufacturerPartNumber <> "" Then
                                        .Parameters.AddWithValue("@ManufacturerPartNumber", purchaseOrderLineRet.ManufacturerPartNumber)
                                        sqlInsert = sqlInsert & ",ManufacturerPartNumber"
                                        sqlInsertValues = sqlInsertValues & ",@ManufacturerPartNumber"
                                    End If
                                    If purchaseOrderLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", purchaseOrderLineRet.Desc)
                                        sqlInsert = sqlInsert & ",Description"
                                        sqlInsertValues = sqlInsertValues & ",@Description"
                                    End If
                                    If purchaseOrderLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineRet.Quantity))
                                        sqlInsert = sqlInsert & ",Quantity"
                                        sqlInsertValues = sqlInsertValues & ",@Quantity"
                                    End If
                                    If purchaseOrderLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", purchaseOrderLineRet.UnitOfMeasure)
                                        sqlInsert = sqlInsert & ",UnitOfMeasure"
                                        sqlInsertValues = sqlInsertValues & ",@UnitOfMeasure"
                                    End If
                                    If purchaseOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", purchaseOrderLineRet.OverrideUOMSetRef_ListID)
                                        sqlInsert = sqlInsert & ",OverrideUOMSetRef_ListID"
                                        sqlInsertValues = sqlInsertValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If purchaseOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", purchaseOrderLineRet.OverrideUOMSetRef_FullName)
                                        sqlInsert = sqlInsert & ",OverrideUOMSetRef_FullName"
                                        sqlInsertValues = sqlInsertValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' The same rule as top-level lines: a "%" rate is stored as
                                    ' text, anything else as a decimal.
                                    If purchaseOrderLineRet.Rate <> "" Then
                                        If purchaseOrderLineRet.Rate.Contains("%") Then
                                            .Parameters.AddWithValue("@Rate", purchaseOrderLineRet.Rate)
                                        Else
                                            ' As for top-level lines, a non-numeric rate without
                                            ' "%" throws here. That ends the member lines of this
                                            ' group and every later group of the order.
                                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(purchaseOrderLineRet.Rate))
                                        End If
                                        sqlInsert = sqlInsert & ",Rate"
                                        sqlInsertValues = sqlInsertValues & ",@Rate"
                                    End If
                                    If purchaseOrderLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrderLineRet.ClassRef_ListID)
                                        sqlInsert = sqlInsert & ",ClassRef_ListID"
                                        sqlInsertValues = sqlInsertValues & ",@ClassRef_ListID"
                                    End If
                                    If purchaseOrderLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrderLineRet.ClassRef_FullName)
                                        sqlInsert = sqlInsert & ",ClassRef_FullName"
                                        sqlInsertValues = sqlInsertValues & ",@ClassRef_FullName"
                                    End If
                                    If purchaseOrderLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(purchaseOrderLineRet.Amount))
                                        sqlInsert = sqlInsert & ",Amount"
                                        sqlInsertValues = sqlInsertValues & ",@Amount"
                                    End If
                                    If purchaseOrderLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", purchaseOrderLineRet.CustomerRef_ListID)
                                        sqlInsert = sqlInsert & ",CustomerRef_ListID"
                                        sqlInsertValues = sqlInsertValues & ",@CustomerRef_ListID"
                                    End If
                                    If purchaseOrderLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", purchaseOrderLineRet.CustomerRef_FullName)
                                        sqlInsert = sqlInsert & ",CustomerRef_FullName"
                                        sqlInsertValues = sqlInsertValues & ",@CustomerRef_FullName"
                                    End If
                                    If purchaseOrderLineRet.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineRet.ServiceDate))
                                        sqlInsert = sqlInsert & ",ServiceDate"
                                        sqlInsertValues = sqlInsertValues & ",@ServiceDate"
                                    End If
                                    If purchaseOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrderLineRet.SalesTaxCodeRef_ListID)
                                        sqlInsert = sqlInsert & ",SalesTaxCodeRef_ListID"
                                        sqlInsertValues = sqlInsertValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If purchaseOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrderLineRet.SalesTaxCodeRef_FullName)
                                        sqlInsert = sqlInsert & ",SalesTaxCodeRef_FullName"
                                        sqlInsertValues = sqlInsertValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If purchaseOrderLineRet.ReceivedQuantity <> "" Then
                                        .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(purchaseOrderLineRet.ReceivedQuantity))
                                        sqlInsert = sqlInsert & ",ReceivedQuantity"
                                        sqlInsertValues = sqlInsertValues & ",@ReceivedQuantity"
                                    End If
                                    If purchaseOrderLineRet.IsBilled <> "" Then
                                        .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(purchaseOrderLineRet.IsBilled))
                                        sqlInsert = sqlInsert & ",IsBilled"
                                        sqlInsertValues = sqlInsertValues & ",@IsBilled"
                                    End If
                                    If purchaseOrderLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", purchaseOrderLineRet.Other1)
                                        sqlInsert = sqlInsert & ",Other1"
                                        sqlInsertValues = sqlInsertValues & ",@Other1"
                                    End If
                                    If purchaseOrderLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", purchaseOrderLineRet.Other2)
                                        sqlInsert = sqlInsert & ",Other2"
                                        sqlInsertValues = sqlInsertValues & ",@Other2"
                                    End If
                                    If purchaseOrderLineRet.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrderLineRet.IsManuallyClosed))
                                        sqlInsert = sqlInsert & ",IsManuallyClosed"
                                        sqlInsertValues = sqlInsertValues & ",@IsManuallyClosed"
                                    End If
                                    If purchaseOrderLineRet.UnbilledQuantity <> "" Then
                                        .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(purchaseOrderLineRet.UnbilledQuantity))
                                        sqlInsert = sqlInsert & ",UnbilledQuantity"
                                        sqlInsertValues = sqlInsertValues & ",@UnbilledQuantity"
                                    End If
                                    If purchaseOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrderLineRet.InvSiteLocRef_ListID)
                                        sqlInsert = sqlInsert & ",InvSiteLocRef_ListID"
                                        sqlInsertValues = sqlInsertValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If purchaseOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrderLineRet.InvSiteLocRef_FullName)
                                        sqlInsert = sqlInsert & ",InvSiteLocRef_FullName"
                                        sqlInsertValues = sqlInsertValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    If purchaseOrderLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", purchaseOrderLineRet.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField1"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField1"
                                    If purchaseOrderLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", purchaseOrderLineRet.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField2"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField2"
                                    If purchaseOrderLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", purchaseOrderLineRet.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField3"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField3"
                                    If purchaseOrderLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", purchaseOrderLineRet.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField4"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField4"
                                    If purchaseOrderLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", purchaseOrderLineRet.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField5"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField5"
                                    If purchaseOrderLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", purchaseOrderLineRet.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField6"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField6"
                                    If purchaseOrderLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", purchaseOrderLineRet.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField7"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField7"
                                    If purchaseOrderLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", purchaseOrderLineRet.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField8"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField8"
                                    If purchaseOrderLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", purchaseOrderLineRet.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField9"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField9"
                                    If purchaseOrderLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", purchaseOrderLineRet.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField10"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField10"
                                    If purchaseOrderLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", purchaseOrderLineRet.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField11"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField11"
                                    If purchaseOrderLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", purchaseOrderLineRet.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField12"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField12"
                                    If purchaseOrderLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", purchaseOrderLineRet.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField13"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField13"
                                    If purchaseOrderLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", purchaseOrderLineRet.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField14"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField14"
                                    If purchaseOrderLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", purchaseOrderLineRet.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    sqlInsert = sqlInsert & ",CustomField15"
                                    sqlInsertValues = sqlInsertValues & ",@CustomField15"
                                    ' A member line's PARENT_IDKEY and GroupPARENT_IDKEY come from
                                    ' its own object. This method copies nothing from the
                                    ' enclosing group or order into them.
                                    If purchaseOrderLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineRet.PARENT_IDKEY)
                                        sqlInsert = sqlInsert & ",PARENT_IDKEY"
                                        sqlInsertValues = sqlInsertValues & ",@PARENT_IDKEY"
                                    End If
                                    If purchaseOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineRet.GroupPARENT_IDKEY)
                                        sqlInsert = sqlInsert & ",GroupPARENT_IDKEY"
                                        sqlInsertValues = sqlInsertValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 again means no sequence number is written.
                                    If purchaseOrderLineRet.SeqNum <> -1 Then
                                        'not a normal column 
                                        .Parameters.AddWithValue("@SeqNum", purchaseOrderLineRet.SeqNum.ToString)
                                        sqlInsert = sqlInsert & ",SeqNum"
                                        sqlInsertValues = sqlInsertValues & ",@SeqNum"
                                    End If

                                    ' For example, a member line with TxnLineID, Quantity and
                                    ' GroupPARENT_IDKEY gives "INSERT INTO purchaseorderlineret (
                                    ' TxnLineID,Quantity,CustomField1,...,CustomField15,GroupPARENT_IDKEY
                                    ' ) VALUES ( ... )". GroupPARENT_IDKEY comes after the custom
                                    ' fields because of the order of the If blocks.
                                    sql = sql & sqlInsert & " ) VALUES ( " & sqlInsertValues & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' Each member line is its own statement, and a failure here ends
                                ' the whole group pass for this order.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()

                            Next

                        Next

                        ' Signals that this order's groups and member lines are finished.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Group rows and member lines inserted before the failure stay in place.
                        ' Later groups of this order are skipped.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrder.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                        ' The Catch sits outside both the group loop and the member loop, so one
                        ' failure anywhere in them ends the pass for this order. The next order
                        ' starts again with its own delete and inserts.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                End If
            Next

        End If

    End Sub

#End Region



End Class
