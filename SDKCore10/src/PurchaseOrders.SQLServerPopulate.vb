Imports System.Data.SqlClient
Imports Enumerations
Imports MySql.Data.MySqlClient

Partial Public Class PurchaseOrders

    ''' <summary>
    ''' Writes each purchase order header to SQL Server, updating it when its TxnID is already
    ''' stored and inserting it otherwise. When gSupportSubTablesPopulate is set, three more passes
    ''' over the whole list delete and rewrite the linked transactions, the order lines, and the
    ''' line groups with their lines. Every order in every pass has its own Try, so a failure stops
    ''' only that order's work in that pass. Text fields are tested with &lt;&gt; "", and VB treats
    ''' Nothing as equal to "", so a Nothing field is handled the same as an empty one.
    ''' </summary>
    Private Sub SQLServerPopulate(_purchaseOrderList As List(Of PurchaseOrder))
        ' SQLstring holds the statement being built and is what every Catch logs. SQLstring2 and
        ' SQLstring3 hold the INSERT column and value lists, and SQLstring4 holds the count query.
        ' All four are declared outside the loops, so a Catch can log the text as it stood when
        ' the failure happened.
        Dim SQLstring As String = ""
        ' SQLstring2 collects the column names of whichever INSERT is being built, header or
        ' child. Every INSERT clears it before adding its first column, so names from an earlier
        ' statement never carry into the next one. The UPDATE path never reads or writes it.
        Dim SQLstring2 As String = ""
        ' SQLstring3 receives the parameter names that pair with SQLstring2's columns. Each block
        ' that appends a column to one list appends the same name, prefixed with @, to the other,
        ' so the nth column and the nth value always line up. Example: ",TxnDate" in SQLstring2
        ' sits opposite ",@TxnDate" here.
        Dim SQLstring3 As String = ""
        ' Only the existence lookup writes SQLstring4, and it receives the same fixed text each
        ' time. After the count command is built from it, nothing else in the method reads it.
        Dim SQLstring4 As String = ""
        ' Declared As Object because ExecuteScalar returns Object, and the late-bound rowcount > 0
        ' below compares the boxed Integer that COUNT(*) yields. It is declared outside the loop
        ' and set only by the count query, so when that query is skipped the If below uses the
        ' value rowcount already holds. That value is 0 for the first order, which sends it to
        ' INSERT.
        Dim rowcount As Object = 0
        ' These totals are summed in the first pass and then passed to ChildRecordEvent as the
        ' totals for each child table.
        Dim linkedtxnPopulatedCount As Long = 0
        ' Each stored order adds only its direct line list into this total. Lines that sit inside
        ' a line group are never added, yet the group pass reports its grouped lines against this
        ' same total, so the second number in those events counts direct lines alone.
        Dim purchaseorderLinePopulatedCount As Long = 0
        ' One is added per group in each stored order's group list, and the lines inside those
        ' groups add nothing here. Example: an order with no direct lines and two groups of three
        ' lines each adds 2 to this total and 0 to the line total.
        Dim purchaseorderLineGroupPopulatedCount As Long = 0

        ' This first pass writes headers only. Children are written in the later passes, after
        ' every header has been tried.
        For Each purchaseOrder In _purchaseOrderList
            ' The Try covers one order's header, from the cancel test through the child totals. A
            ' failure anywhere inside it skips the counters, the progress event and the totals for
            ' that order, and the loop carries on with the next order in list order.
            Try
                ' Checked once per order, before anything is written for it. Orders already
                ' written stay written. Exit Sub also skips every child-table pass, so no children
                ' are written at all.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Cleared for each order. If the count query fails (it uses SQLstring4), the log
                ' then shows an empty statement rather than the previous order's.
                SQLstring = ""

                ' Raised once for every order reached, with the same text each time, before the
                ' existence lookup. A listener counting these events gets the number of orders
                ' attempted, including orders that later fail.
                RaiseEvent StatusEvent("Sending to database: PurchaseOrder")

                ' The existence lookup runs when user data is supported, when gAppendData is empty
                ' or Nothing, or when the table is flagged as holding records. VB's Or evaluates
                ' all three operands. That costs nothing here, since each one only reads a global.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Any count above 0 takes the UPDATE path, including 2 or more rows that share
                    ' one TxnID. The UPDATE's WHERE then matches every one of those rows.
                    SQLstring4 = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = @TxnID"
                    ' commandSQL is not declared in this method, so every command built here is
                    ' held in that one variable and each assignment replaces the object it held
                    ' before. COUNT(*) without GROUP BY always yields exactly one row, so the
                    ' scalar read below is a number and never Nothing.
                    commandSQL = New SqlClient.SqlCommand(SQLstring4, oConnSQL)
                    ' If() turns a Nothing TxnID into an empty string. SqlClient treats a
                    ' parameter whose value is Nothing as not supplied, and the query would fail
                    ' with a missing-parameter error.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(purchaseOrder.TxnID, ""))
                    ' For a COUNT(*) query, ExecuteScalar returns the count as a boxed Integer. An
                    ' error here reaches the Catch while SQLstring is still empty.
                    rowcount = commandSQL.ExecuteScalar
                End If

                ' The lookup condition reads only globals, and nothing in this method changes
                ' them, so within one call the lookup runs for every order or for none. When it
                ' runs for none, rowcount stays 0 and every order is inserted. Example: with
                ' gSupportUserDataField and gTableHasRecords False and gAppendData non-empty, even
                ' an order whose TxnID is already stored goes to INSERT.
                If rowcount > 0 Then
                    '*************************************************************************************
                    'UPDATE
                    '*************************************************************************************
                    SQLstring = "UPDATE purchaseorder Set "

                    ' A new command is created for every order, so no parameter left from the
                    ' count query or from the previous order can reach this statement. It starts
                    ' with no connection and no text, and both are assigned only after every field
                    ' has been added.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        ' The command was created one line earlier, so its parameter list is
                        ' already empty and this Clear removes nothing.
                        .Parameters.Clear()

                        If purchaseOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, and text it
                            ' cannot read throws FormatException. AddWithValue infers the SQL type
                            ' from the .NET value, so a DateTime is sent as datetime rather than
                            ' text. A value outside the range of SQL Server's datetime type fails
                            ' when the command executes. In each case the exception reaches the
                            ' Catch and this whole order is skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(purchaseOrder.TimeCreated))
                            ' This is the only SET clause written without a leading comma, and
                            ' every clause after it starts with one. When TimeCreated is empty,
                            ' the leading comma is removed before the WHERE is appended. A new
                            ' column goes after this block with its own leading comma. Example:
                            ' with TimeCreated and EditSequence set, the text begins "UPDATE
                            ' purchaseorder Set TimeCreated=@TimeCreated,EditSequence=@EditSequence".
                            SQLstring = SQLstring & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified is parsed the same way as TimeCreated. When TimeCreated is
                        ' empty and this field is set, the text reads "UPDATE purchaseorder Set
                        ' ,TimeModified=@TimeModified" until the prefix repair below drops the
                        ' comma.
                        If purchaseOrder.TimeModified <> "" Then
                            ' Each field adds its parameter before its clause. When a conversion
                            ' throws, the text therefore never names a parameter that was not
                            ' added, and the logged statement ends at the last clause that
                            ' succeeded.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(purchaseOrder.TimeModified))
                            SQLstring = SQLstring & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is passed as the source text without parsing. Any non-empty
                        ' string is accepted at this point, and a mismatch with the column's type
                        ' shows up only when the server runs the statement.
                        If purchaseOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", purchaseOrder.EditSequence)
                            SQLstring = SQLstring & ",EditSequence=@EditSequence"
                        End If
                        If purchaseOrder.TxnNumber <> "" Then
                            ' Int32.Parse throws FormatException on anything but an optionally
                            ' signed integer, and OverflowException above 2147483647. Either one
                            ' sends this order to the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(purchaseOrder.TxnNumber))
                            ' Because the parse runs before this append, a failing value leaves
                            ' its clause out of the logged text. Example: with TxnNumber "12a",
                            ' the log shows the statement through the EditSequence clause, or only
                            ' the prefix when the three fields before it are empty.
                            SQLstring = SQLstring & ",TxnNumber=@TxnNumber"
                        End If
                        ' The UPDATE follows two rules. Text fields such as this reference are
                        ' always written, as NULL when the source is empty, so a value cleared at
                        ' the source is cleared in the row too. Dates, numbers, booleans, the
                        ' currency and sales tax references, ExternalGUID and UserData are written
                        ' only when non-empty, so an empty source value keeps what the row already
                        ' holds. Example: if RefNumber and TotalAmount both arrive empty,
                        ' RefNumber becomes NULL and TotalAmount keeps its stored amount.
                        If purchaseOrder.VendorRef_ListID <> "" Then
                            ' String values go as nvarchar parameters sized from the text. Nothing
                            ' is trimmed, so a value made only of spaces passes the <> "" test and
                            ' is written as spaces rather than NULL.
                            .Parameters.AddWithValue("@VendorRef_ListID", purchaseOrder.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which SqlClient sends as a real SQL
                            ' NULL. Unlike a Nothing value, it counts as a supplied parameter, so
                            ' the statement still finds @VendorRef_ListID.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' This append sits outside the If, so the clause is in every UPDATE.
                        ' Because it always appears, the SET list is never empty, even when every
                        ' field that is skipped when empty arrives blank.
                        SQLstring = SQLstring & ",VendorRef_ListID=@VendorRef_ListID"
                        ' The ListID and FullName of one reference are tested separately. Example:
                        ' a vendor reference with a ListID but an empty FullName stores the ListID
                        ' and sets VendorRef_FullName to NULL.
                        If purchaseOrder.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", purchaseOrder.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorRef_FullName=@VendorRef_FullName"
                        ' The class reference follows the clear-to-NULL rule. A class removed at
                        ' the source therefore empties both class columns on the next update of
                        ' that order.
                        If purchaseOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrder.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ClassRef_ListID=@ClassRef_ListID"
                        If purchaseOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrder.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ClassRef_FullName=@ClassRef_FullName"
                        ' The site and site-location references are separate pairs. Each of the
                        ' four columns is decided by its own test, so either reference can become
                        ' NULL while the other keeps a value.
                        If purchaseOrder.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", purchaseOrder.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        If purchaseOrder.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", purchaseOrder.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        If purchaseOrder.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrder.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        If purchaseOrder.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrder.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        ' The ship-to entity pair is independent of the vendor pair above. An
                        ' order whose ship-to reference is empty gets NULL in both ship-to
                        ' columns, even when its vendor reference is set.
                        If purchaseOrder.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", purchaseOrder.ShipToEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipToEntityRef_ListID=@ShipToEntityRef_ListID"
                        If purchaseOrder.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", purchaseOrder.ShipToEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipToEntityRef_FullName=@ShipToEntityRef_FullName"
                        ' The template columns follow the same clear-to-NULL rule, so every update
                        ' of an order without a template sets both template columns to NULL.
                        If purchaseOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", purchaseOrder.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",TemplateRef_ListID=@TemplateRef_ListID"
                        If purchaseOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", purchaseOrder.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' TxnDate, DueDate and ExpectedDate follow the skip-when-empty rule, so a
                        ' stored date survives an update that brings none.
                        If purchaseOrder.TxnDate <> "" Then
                            ' Text that holds a date without a time converts to midnight of that
                            ' day, and that DateTime is what the parameter carries to the server.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(purchaseOrder.TxnDate))
                            SQLstring = SQLstring & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber stays text from source to column, so leading zeros in a value
                        ' such as "00042" are kept exactly.
                        If purchaseOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", purchaseOrder.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",RefNumber=@RefNumber"
                        ' Each vendor address part is its own column with its own NULL rule.
                        ' Example: if the source address drops from three lines to two, the update
                        ' sets VendorAddress_Addr3 to NULL rather than keeping the old third line.
                        If purchaseOrder.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", purchaseOrder.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        If purchaseOrder.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", purchaseOrder.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        If purchaseOrder.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", purchaseOrder.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        If purchaseOrder.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", purchaseOrder.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        If purchaseOrder.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", purchaseOrder.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        If purchaseOrder.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", purchaseOrder.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_City=@VendorAddress_City"
                        If purchaseOrder.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", purchaseOrder.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_State=@VendorAddress_State"
                        ' The postal code is passed as text and never parsed, so codes with
                        ' letters, spaces or leading zeros are stored exactly as given.
                        If purchaseOrder.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", purchaseOrder.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        If purchaseOrder.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", purchaseOrder.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Country=@VendorAddress_Country"
                        ' The note closes the ten vendor address columns. The ship address block
                        ' that follows repeats the same ten parts in the same order under the
                        ' ShipAddress_ prefix.
                        If purchaseOrder.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", purchaseOrder.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorAddress_Note=@VendorAddress_Note"
                        ' The ship address is handled apart from the vendor address. A blank ship
                        ' address clears all ten ship columns on update and leaves the vendor
                        ' address columns to their own tests.
                        If purchaseOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", purchaseOrder.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If purchaseOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", purchaseOrder.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If purchaseOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", purchaseOrder.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If purchaseOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", purchaseOrder.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If purchaseOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", purchaseOrder.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If purchaseOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", purchaseOrder.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_City=@ShipAddress_City"
                        If purchaseOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", purchaseOrder.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_State=@ShipAddress_State"
                        If purchaseOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", purchaseOrder.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If purchaseOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", purchaseOrder.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Country=@ShipAddress_Country"
                        If purchaseOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", purchaseOrder.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipAddress_Note=@ShipAddress_Note"
                        ' The terms pair is cleared to NULL when empty, like the other reference
                        ' pairs in the UPDATE except currency and sales tax code.
                        If purchaseOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", purchaseOrder.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",TermsRef_ListID=@TermsRef_ListID"
                        If purchaseOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", purchaseOrder.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",TermsRef_FullName=@TermsRef_FullName"
                        If purchaseOrder.DueDate <> "" Then
                            ' A DueDate that cannot be parsed stops this order here. The clauses
                            ' after it are never added, and because the statement never runs, the
                            ' stored header keeps every value it had, not only its due date.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(purchaseOrder.DueDate))
                            SQLstring = SQLstring & ",DueDate=@DueDate"
                        End If
                        If purchaseOrder.ExpectedDate <> "" Then
                            ' ExpectedDate is parsed and skipped exactly like DueDate, but the two
                            ' are tested separately. A row can take a new due date and keep its
                            ' stored expected date when ExpectedDate arrives empty.
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(purchaseOrder.ExpectedDate))
                            SQLstring = SQLstring & ",ExpectedDate=@ExpectedDate"
                        End If
                        ' The ship method pair follows the clear-to-NULL rule, with ListID and
                        ' FullName tested separately.
                        If purchaseOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", purchaseOrder.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If purchaseOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", purchaseOrder.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' FOB is free text passed unchanged and is set to NULL when empty.
                        If purchaseOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", purchaseOrder.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",FOB=@FOB"
                        If purchaseOrder.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the current culture. Under a culture where
                            ' the comma is the decimal separator and the period groups digits,
                            ' "12.50" parses without error as 1250. Unreadable text throws
                            ' FormatException and skips the order.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrder.TotalAmount))
                            SQLstring = SQLstring & ",TotalAmount=@TotalAmount"
                        End If
                        ' Unlike most references in the UPDATE, the currency reference is set only
                        ' when non-empty, so an empty value leaves the stored currency in place.
                        If purchaseOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", purchaseOrder.CurrencyRef_ListID)
                            SQLstring = SQLstring & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If purchaseOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", purchaseOrder.CurrencyRef_FullName)
                            SQLstring = SQLstring & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If purchaseOrder.ExchangeRate <> "" Then
                            ' The reverse case also holds. Under a culture that groups digits with
                            ' the comma, "1,25" parses as 125 without error, and that decimal is
                            ' what the exchange rate parameter carries.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(purchaseOrder.ExchangeRate))
                            SQLstring = SQLstring & ",ExchangeRate=@ExchangeRate"
                        End If
                        If purchaseOrder.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is parsed on its own. Nothing here checks it
                            ' against TotalAmount times ExchangeRate, so the number the source
                            ' sends is stored as it is.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(purchaseOrder.TotalAmountInHomeCurrency))
                            SQLstring = SQLstring & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If purchaseOrder.Memo <> "" Then
                            ' Memo is bracketed so SQL Server reads it as a column name. The
                            ' parameter name differs from the column and must match the one used
                            ' in the SET clause.
                            .Parameters.AddWithValue("@FooMemo", purchaseOrder.Memo)
                        Else
                            ' An empty memo is sent as NULL, so a memo removed at the source is
                            ' removed from the row too.
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",[Memo]=@FooMemo"
                        If purchaseOrder.VendorMsg <> "" Then
                            ' VendorMsg is free text and follows the clear-to-NULL rule.
                            .Parameters.AddWithValue("@VendorMsg", purchaseOrder.VendorMsg)
                        Else
                            .Parameters.AddWithValue("@VendorMsg", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",VendorMsg=@VendorMsg"
                        If purchaseOrder.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", ignoring case and
                            ' surrounding spaces. Values such as "1", "0" or "yes" throw
                            ' FormatException and skip the order.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(purchaseOrder.IsToBePrinted))
                            ' AddWithValue types a Boolean as a bit parameter, so the column
                            ' receives 1 or 0 rather than the source text.
                            SQLstring = SQLstring & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If purchaseOrder.IsToBeEmailed <> "" Then
                            ' IsToBeEmailed uses the same conversion as IsToBePrinted, and an
                            ' empty value leaves the stored flag as it is.
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(purchaseOrder.IsToBeEmailed))
                            SQLstring = SQLstring & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If purchaseOrder.IsTaxIncluded <> "" Then
                            ' Each of the three flags is tested and converted on its own, so one
                            ' empty flag does not stop the others from being written.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(purchaseOrder.IsTaxIncluded))
                            SQLstring = SQLstring & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The sales tax code is written only when non-empty, so an empty value
                        ' keeps the stored code instead of clearing it.
                        If purchaseOrder.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrder.SalesTaxCodeRef_ListID)
                            SQLstring = SQLstring & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If purchaseOrder.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrder.SalesTaxCodeRef_FullName)
                            SQLstring = SQLstring & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If purchaseOrder.Other1 <> "" Then
                            ' Other1 and Other2 are free text, each cleared to NULL when empty.
                            .Parameters.AddWithValue("@Other1", purchaseOrder.Other1)
                        Else
                            .Parameters.AddWithValue("@Other1", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",Other1=@Other1"
                        If purchaseOrder.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", purchaseOrder.Other2)
                        Else
                            .Parameters.AddWithValue("@Other2", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",Other2=@Other2"
                        If purchaseOrder.IsManuallyClosed <> "" Then
                            ' Because the flags are skipped when empty, this path cannot turn a
                            ' stored flag back into NULL. It can only set the flag to true or
                            ' false.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrder.IsManuallyClosed))
                            SQLstring = SQLstring & ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        If purchaseOrder.IsFullyReceived <> "" Then
                            ' IsFullyReceived follows the same skip-when-empty rule and bit
                            ' conversion as the other flags.
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(purchaseOrder.IsFullyReceived))
                            SQLstring = SQLstring & ",IsFullyReceived=@IsFullyReceived"
                        End If
                        ' ExternalGUID is sent as text and only when non-empty. Any conversion to
                        ' the column's type happens on the server.
                        If purchaseOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", purchaseOrder.ExternalGUID)
                            SQLstring = SQLstring & ",ExternalGUID=@ExternalGUID"
                        End If
                        If purchaseOrder.CustomField1 <> "" Then
                            ' The fifteen custom fields follow the clear-to-NULL rule. With them,
                            ' 57 SET clauses appear in every UPDATE whatever the source holds: the
                            ' 42 text columns from VendorRef_ListID through Other2, plus these
                            ' fifteen.
                            .Parameters.AddWithValue("@CustomField1", purchaseOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField1=@CustomField1"
                        If purchaseOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", purchaseOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField2=@CustomField2"
                        If purchaseOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", purchaseOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField3=@CustomField3"
                        If purchaseOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", purchaseOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField4=@CustomField4"
                        If purchaseOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", purchaseOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField5=@CustomField5"
                        If purchaseOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", purchaseOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField6=@CustomField6"
                        If purchaseOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", purchaseOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField7=@CustomField7"
                        If purchaseOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", purchaseOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField8=@CustomField8"
                        If purchaseOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", purchaseOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField9=@CustomField9"
                        If purchaseOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", purchaseOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField10=@CustomField10"
                        If purchaseOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", purchaseOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField11=@CustomField11"
                        If purchaseOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", purchaseOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField12=@CustomField12"
                        If purchaseOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", purchaseOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField13=@CustomField13"
                        If purchaseOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", purchaseOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField14=@CustomField14"
                        If purchaseOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", purchaseOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        SQLstring = SQLstring & ",CustomField15=@CustomField15"
                        ' UserData is set only when non-empty, in both the UPDATE and the INSERT.
                        If purchaseOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", purchaseOrder.UserData)
                            SQLstring = SQLstring & ",UserData=@UserData"
                        End If

                        ' Parameter values never enter SQLstring, so this pattern can match only
                        ' the statement's own prefix. When TimeCreated was set, the text begins
                        ' "Set TimeCreated" and Replace leaves it unchanged.
                        SQLstring = SQLstring.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")
                        ' The WHERE parameter reuses the name @TxnID. No other parameter in this
                        ' statement has that name, because each order gets a new command.
                        If purchaseOrder.TxnID <> "" Then
                            ' The WHERE compares against the same TxnID the count query looked up,
                            ' so the rows this UPDATE changes are the rows that were counted.
                            .Parameters.AddWithValue("@TxnID", purchaseOrder.TxnID)
                            SQLstring = SQLstring & " WHERE TxnID=@TxnID"
                        End If

                        ' oConnSQL is used as given. Nothing in this method opens or closes it, so
                        ' it must already be open when the method is called.
                        .Connection = oConnSQL
                        ' Text is already the default command type. Setting it makes plain that
                        ' the command is a SQL statement rather than a procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned once the text is final. When ExecuteNonQuery
                        ' throws, the SQLstring the Catch logs is therefore exactly the statement
                        ' that was sent.
                        .CommandText = SQLstring
                    End With

                    ' The row count from ExecuteNonQuery is not read. gRowsUpdated grows by one
                    ' for each order whose UPDATE ran without an exception, whether it matched one
                    ' row or several.
                    commandSQL.ExecuteNonQuery()
                    ' Disposing the command does not close oConnSQL, and the next statement uses
                    ' that connection again.
                    commandSQL.Dispose()
                    ' gRowsUpdated is not reset in this method, so it keeps counting from whatever
                    ' value it held on entry.
                    gRowsUpdated += 1

                Else
                    '*************************************************************************************
                    'INSERT
                    '*************************************************************************************
                    SQLstring2 = ""
                    SQLstring3 = ""
                    ' The opening parenthesis is already part of this prefix, which is why the
                    ' first column appended must carry no comma and the text shows a space before
                    ' it.
                    SQLstring = "INSERT INTO purchaseorder ( "

                    ' As in the UPDATE, each INSERT gets a new command, so parameter names such as
                    ' @TxnID never collide with those of another order.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the only column written without a leading comma. The column
                        ' list in SQLstring2 and the value list in SQLstring3 are built in step
                        ' and must keep the same order. Example: with only TxnID and TxnDate set,
                        ' the text is "INSERT INTO purchaseorder (
                        ' TxnID,TxnDate,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TxnDate,@CustomField1,...,@CustomField15 )". The lists parse
                        ' only when TxnID is non-empty.
                        If purchaseOrder.TxnID <> "" Then
                            ' The TxnID stored here is what later runs look up. On a run where the
                            ' lookup is enabled, an order inserted now is found and sent to UPDATE
                            ' rather than inserted a second time.
                            .Parameters.AddWithValue("@TxnID", purchaseOrder.TxnID)
                            SQLstring2 = SQLstring2 & "TxnID"
                            SQLstring3 = SQLstring3 & "@TxnID"
                        End If
                        If purchaseOrder.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(purchaseOrder.TimeCreated))
                            SQLstring2 = SQLstring2 & ",TimeCreated"
                            SQLstring3 = SQLstring3 & ",@TimeCreated"
                        End If
                        If purchaseOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(purchaseOrder.TimeModified))
                            SQLstring2 = SQLstring2 & ",TimeModified"
                            SQLstring3 = SQLstring3 & ",@TimeModified"
                        End If
                        If purchaseOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", purchaseOrder.EditSequence)
                            SQLstring2 = SQLstring2 & ",EditSequence"
                            SQLstring3 = SQLstring3 & ",@EditSequence"
                        End If
                        If purchaseOrder.TxnNumber <> "" Then
                            ' The Int32 parse accepts a leading sign and surrounding white space,
                            ' as in the UPDATE. Example: " 42 " is stored as 42.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(purchaseOrder.TxnNumber))
                            SQLstring2 = SQLstring2 & ",TxnNumber"
                            SQLstring3 = SQLstring3 & ",@TxnNumber"
                        End If
                        ' In the INSERT every field except the fifteen custom fields is left out
                        ' when empty. Those columns then take whatever default or NULL the table
                        ' defines.
                        If purchaseOrder.VendorRef_ListID <> "" Then
                            ' For an empty vendor reference the UPDATE sends NULL, but the INSERT
                            ' leaves the column out. The two give the same row only when the
                            ' column's default is NULL.
                            .Parameters.AddWithValue("@VendorRef_ListID", purchaseOrder.VendorRef_ListID)
                            SQLstring2 = SQLstring2 & ",VendorRef_ListID"
                            SQLstring3 = SQLstring3 & ",@VendorRef_ListID"
                        End If
                        If purchaseOrder.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", purchaseOrder.VendorRef_FullName)
                            SQLstring2 = SQLstring2 & ",VendorRef_FullName"
                            SQLstring3 = SQLstring3 & ",@VendorRef_FullName"
                        End If
                        If purchaseOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrder.ClassRef_ListID)
                            SQLstring2 = SQLstring2 & ",ClassRef_ListID"
                            SQLstring3 = SQLstring3 & ",@ClassRef_ListID"
                        End If
                        If purchaseOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrder.ClassRef_FullName)
                            SQLstring2 = SQLstring2 & ",ClassRef_FullName"
                            SQLstring3 = SQLstring3 & ",@ClassRef_FullName"
                        End If
                        If purchaseOrder.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", purchaseOrder.InvSiteRef_ListID)
                            SQLstring2 = SQLstring2 & ",InvSiteRef_ListID"
                            SQLstring3 = SQLstring3 & ",@InvSiteRef_ListID"
                        End If
                        If purchaseOrder.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", purchaseOrder.InvSiteRef_FullName)
                            SQLstring2 = SQLstring2 & ",InvSiteRef_FullName"
                            SQLstring3 = SQLstring3 & ",@InvSiteRef_FullName"
                        End If
                        If purchaseOrder.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrder.InvSiteLocRef_ListID)
                            SQLstring2 = SQLstring2 & ",InvSiteLocRef_ListID"
                            SQLstring3 = SQLstring3 & ",@InvSiteLocRef_ListID"
                        End If
                        If purchaseOrder.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrder.InvSiteLocRef_FullName)
                            SQLstring2 = SQLstring2 & ",InvSiteLocRef_FullName"
                            SQLstring3 = SQLstring3 & ",@InvSiteLocRef_FullName"
                        End If
                        If purchaseOrder.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", purchaseOrder.ShipToEntityRef_ListID)
                            SQLstring2 = SQLstring2 & ",ShipToEntityRef_ListID"
                            SQLstring3 = SQLstring3 & ",@ShipToEntityRef_ListID"
                        End If
                        If purchaseOrder.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", purchaseOrder.ShipToEntityRef_FullName)
                            SQLstring2 = SQLstring2 & ",ShipToEntityRef_FullName"
                            SQLstring3 = SQLstring3 & ",@ShipToEntityRef_FullName"
                        End If
                        If purchaseOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", purchaseOrder.TemplateRef_ListID)
                            SQLstring2 = SQLstring2 & ",TemplateRef_ListID"
                            SQLstring3 = SQLstring3 & ",@TemplateRef_ListID"
                        End If
                        If purchaseOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", purchaseOrder.TemplateRef_FullName)
                            SQLstring2 = SQLstring2 & ",TemplateRef_FullName"
                            SQLstring3 = SQLstring3 & ",@TemplateRef_FullName"
                        End If
                        If purchaseOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(purchaseOrder.TxnDate))
                            SQLstring2 = SQLstring2 & ",TxnDate"
                            SQLstring3 = SQLstring3 & ",@TxnDate"
                        End If
                        If purchaseOrder.RefNumber <> "" Then
                            ' RefNumber is kept as text here too. When it is empty the column is
                            ' not named at all, so a new row has a reference number only if the
                            ' source supplies one.
                            .Parameters.AddWithValue("@RefNumber", purchaseOrder.RefNumber)
                            SQLstring2 = SQLstring2 & ",RefNumber"
                            SQLstring3 = SQLstring3 & ",@RefNumber"
                        End If
                        If purchaseOrder.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", purchaseOrder.VendorAddress_Addr1)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Addr1"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Addr1"
                        End If
                        If purchaseOrder.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", purchaseOrder.VendorAddress_Addr2)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Addr2"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Addr2"
                        End If
                        If purchaseOrder.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", purchaseOrder.VendorAddress_Addr3)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Addr3"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Addr3"
                        End If
                        If purchaseOrder.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", purchaseOrder.VendorAddress_Addr4)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Addr4"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Addr4"
                        End If
                        If purchaseOrder.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", purchaseOrder.VendorAddress_Addr5)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Addr5"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Addr5"
                        End If
                        If purchaseOrder.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", purchaseOrder.VendorAddress_City)
                            SQLstring2 = SQLstring2 & ",VendorAddress_City"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_City"
                        End If
                        If purchaseOrder.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", purchaseOrder.VendorAddress_State)
                            SQLstring2 = SQLstring2 & ",VendorAddress_State"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_State"
                        End If
                        If purchaseOrder.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", purchaseOrder.VendorAddress_PostalCode)
                            SQLstring2 = SQLstring2 & ",VendorAddress_PostalCode"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_PostalCode"
                        End If
                        If purchaseOrder.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", purchaseOrder.VendorAddress_Country)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Country"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Country"
                        End If
                        If purchaseOrder.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", purchaseOrder.VendorAddress_Note)
                            SQLstring2 = SQLstring2 & ",VendorAddress_Note"
                            SQLstring3 = SQLstring3 & ",@VendorAddress_Note"
                        End If
                        If purchaseOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", purchaseOrder.ShipAddress_Addr1)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Addr1"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Addr1"
                        End If
                        If purchaseOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", purchaseOrder.ShipAddress_Addr2)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Addr2"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Addr2"
                        End If
                        If purchaseOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", purchaseOrder.ShipAddress_Addr3)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Addr3"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Addr3"
                        End If
                        If purchaseOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", purchaseOrder.ShipAddress_Addr4)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Addr4"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Addr4"
                        End If
                        If purchaseOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", purchaseOrder.ShipAddress_Addr5)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Addr5"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Addr5"
                        End If
                        If purchaseOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", purchaseOrder.ShipAddress_City)
                            SQLstring2 = SQLstring2 & ",ShipAddress_City"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_City"
                        End If
                        If purchaseOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", purchaseOrder.ShipAddress_State)
                            SQLstring2 = SQLstring2 & ",ShipAddress_State"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_State"
                        End If
                        If purchaseOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", purchaseOrder.ShipAddress_PostalCode)
                            SQLstring2 = SQLstring2 & ",ShipAddress_PostalCode"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_PostalCode"
                        End If
                        If purchaseOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", purchaseOrder.ShipAddress_Country)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Country"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Country"
                        End If
                        If purchaseOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", purchaseOrder.ShipAddress_Note)
                            SQLstring2 = SQLstring2 & ",ShipAddress_Note"
                            SQLstring3 = SQLstring3 & ",@ShipAddress_Note"
                        End If
                        If purchaseOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", purchaseOrder.TermsRef_ListID)
                            SQLstring2 = SQLstring2 & ",TermsRef_ListID"
                            SQLstring3 = SQLstring3 & ",@TermsRef_ListID"
                        End If
                        If purchaseOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", purchaseOrder.TermsRef_FullName)
                            SQLstring2 = SQLstring2 & ",TermsRef_FullName"
                            SQLstring3 = SQLstring3 & ",@TermsRef_FullName"
                        End If
                        If purchaseOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(purchaseOrder.DueDate))
                            SQLstring2 = SQLstring2 & ",DueDate"
                            SQLstring3 = SQLstring3 & ",@DueDate"
                        End If
                        If purchaseOrder.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(purchaseOrder.ExpectedDate))
                            SQLstring2 = SQLstring2 & ",ExpectedDate"
                            SQLstring3 = SQLstring3 & ",@ExpectedDate"
                        End If
                        If purchaseOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", purchaseOrder.ShipMethodRef_ListID)
                            SQLstring2 = SQLstring2 & ",ShipMethodRef_ListID"
                            SQLstring3 = SQLstring3 & ",@ShipMethodRef_ListID"
                        End If
                        If purchaseOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", purchaseOrder.ShipMethodRef_FullName)
                            SQLstring2 = SQLstring2 & ",ShipMethodRef_FullName"
                            SQLstring3 = SQLstring3 & ",@ShipMethodRef_FullName"
                        End If
                        If purchaseOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", purchaseOrder.FOB)
                            SQLstring2 = SQLstring2 & ",FOB"
                            SQLstring3 = SQLstring3 & ",@FOB"
                        End If
                        If purchaseOrder.TotalAmount <> "" Then
                            ' The amount passes through the same culture-dependent
                            ' Convert.ToDecimal as in the UPDATE, so an insert and an update of
                            ' the same text store the same number.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrder.TotalAmount))
                            SQLstring2 = SQLstring2 & ",TotalAmount"
                            SQLstring3 = SQLstring3 & ",@TotalAmount"
                        End If
                        If purchaseOrder.CurrencyRef_ListID <> "" Then
                            ' The currency pair is inserted only when given. Since the UPDATE also
                            ' skips it when empty, an absent currency never overwrites the column
                            ' on either path.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", purchaseOrder.CurrencyRef_ListID)
                            SQLstring2 = SQLstring2 & ",CurrencyRef_ListID"
                            SQLstring3 = SQLstring3 & ",@CurrencyRef_ListID"
                        End If
                        If purchaseOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", purchaseOrder.CurrencyRef_FullName)
                            SQLstring2 = SQLstring2 & ",CurrencyRef_FullName"
                            SQLstring3 = SQLstring3 & ",@CurrencyRef_FullName"
                        End If
                        If purchaseOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(purchaseOrder.ExchangeRate))
                            SQLstring2 = SQLstring2 & ",ExchangeRate"
                            SQLstring3 = SQLstring3 & ",@ExchangeRate"
                        End If
                        If purchaseOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(purchaseOrder.TotalAmountInHomeCurrency))
                            SQLstring2 = SQLstring2 & ",TotalAmountInHomeCurrency"
                            SQLstring3 = SQLstring3 & ",@TotalAmountInHomeCurrency"
                        End If
                        If purchaseOrder.Memo <> "" Then
                            ' The bracketed column name goes into the column list and the
                            ' differently named parameter into the value list. The two appends
                            ' must stay together for the lists to line up.
                            .Parameters.AddWithValue("@FooMemo", purchaseOrder.Memo)
                            SQLstring2 = SQLstring2 & ",[Memo]"
                            SQLstring3 = SQLstring3 & ",@FooMemo"
                        End If
                        If purchaseOrder.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", purchaseOrder.VendorMsg)
                            SQLstring2 = SQLstring2 & ",VendorMsg"
                            SQLstring3 = SQLstring3 & ",@VendorMsg"
                        End If
                        If purchaseOrder.IsToBePrinted <> "" Then
                            ' Flags in the INSERT use the same Boolean parse as the UPDATE and go
                            ' in as bit values.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(purchaseOrder.IsToBePrinted))
                            SQLstring2 = SQLstring2 & ",IsToBePrinted"
                            SQLstring3 = SQLstring3 & ",@IsToBePrinted"
                        End If
                        If purchaseOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(purchaseOrder.IsToBeEmailed))
                            SQLstring2 = SQLstring2 & ",IsToBeEmailed"
                            SQLstring3 = SQLstring3 & ",@IsToBeEmailed"
                        End If
                        If purchaseOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(purchaseOrder.IsTaxIncluded))
                            SQLstring2 = SQLstring2 & ",IsTaxIncluded"
                            SQLstring3 = SQLstring3 & ",@IsTaxIncluded"
                        End If
                        If purchaseOrder.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrder.SalesTaxCodeRef_ListID)
                            SQLstring2 = SQLstring2 & ",SalesTaxCodeRef_ListID"
                            SQLstring3 = SQLstring3 & ",@SalesTaxCodeRef_ListID"
                        End If
                        If purchaseOrder.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrder.SalesTaxCodeRef_FullName)
                            SQLstring2 = SQLstring2 & ",SalesTaxCodeRef_FullName"
                            SQLstring3 = SQLstring3 & ",@SalesTaxCodeRef_FullName"
                        End If
                        If purchaseOrder.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", purchaseOrder.Other1)
                            SQLstring2 = SQLstring2 & ",Other1"
                            SQLstring3 = SQLstring3 & ",@Other1"
                        End If
                        If purchaseOrder.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", purchaseOrder.Other2)
                            SQLstring2 = SQLstring2 & ",Other2"
                            SQLstring3 = SQLstring3 & ",@Other2"
                        End If
                        If purchaseOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrder.IsManuallyClosed))
                            SQLstring2 = SQLstring2 & ",IsManuallyClosed"
                            SQLstring3 = SQLstring3 & ",@IsManuallyClosed"
                        End If
                        If purchaseOrder.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(purchaseOrder.IsFullyReceived))
                            SQLstring2 = SQLstring2 & ",IsFullyReceived"
                            SQLstring3 = SQLstring3 & ",@IsFullyReceived"
                        End If
                        If purchaseOrder.ExternalGUID <> "" Then
                            ' ExternalGUID goes in as text, the same as in the UPDATE.
                            .Parameters.AddWithValue("@ExternalGUID", purchaseOrder.ExternalGUID)
                            SQLstring2 = SQLstring2 & ",ExternalGUID"
                            SQLstring3 = SQLstring3 & ",@ExternalGUID"
                        End If
                        ' The custom fields are always listed, as NULL when empty, so every header
                        ' INSERT names these fifteen columns.
                        If purchaseOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", purchaseOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField1"
                        SQLstring3 = SQLstring3 & ",@CustomField1"
                        If purchaseOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", purchaseOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField2"
                        SQLstring3 = SQLstring3 & ",@CustomField2"
                        If purchaseOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", purchaseOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField3"
                        SQLstring3 = SQLstring3 & ",@CustomField3"
                        If purchaseOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", purchaseOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField4"
                        SQLstring3 = SQLstring3 & ",@CustomField4"
                        If purchaseOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", purchaseOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField5"
                        SQLstring3 = SQLstring3 & ",@CustomField5"
                        If purchaseOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", purchaseOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField6"
                        SQLstring3 = SQLstring3 & ",@CustomField6"
                        If purchaseOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", purchaseOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField7"
                        SQLstring3 = SQLstring3 & ",@CustomField7"
                        If purchaseOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", purchaseOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField8"
                        SQLstring3 = SQLstring3 & ",@CustomField8"
                        If purchaseOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", purchaseOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField9"
                        SQLstring3 = SQLstring3 & ",@CustomField9"
                        If purchaseOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", purchaseOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField10"
                        SQLstring3 = SQLstring3 & ",@CustomField10"
                        If purchaseOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", purchaseOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField11"
                        SQLstring3 = SQLstring3 & ",@CustomField11"
                        If purchaseOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", purchaseOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField12"
                        SQLstring3 = SQLstring3 & ",@CustomField12"
                        If purchaseOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", purchaseOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField13"
                        SQLstring3 = SQLstring3 & ",@CustomField13"
                        If purchaseOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", purchaseOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField14"
                        SQLstring3 = SQLstring3 & ",@CustomField14"
                        If purchaseOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", purchaseOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        SQLstring2 = SQLstring2 & ",CustomField15"
                        SQLstring3 = SQLstring3 & ",@CustomField15"
                        If purchaseOrder.UserData <> "" Then
                            ' UserData is the last optional column. The closing parenthesis
                            ' follows it directly when it is present and follows CustomField15
                            ' otherwise.
                            .Parameters.AddWithValue("@UserData", purchaseOrder.UserData)
                            SQLstring2 = SQLstring2 & ",UserData"
                            SQLstring3 = SQLstring3 & ",@UserData"
                        End If

                        ' The statement is assembled only after every parameter has been added. If
                        ' a conversion above throws, SQLstring still holds just "INSERT INTO
                        ' purchaseorder ( ", and that prefix is what the error log records.
                        SQLstring = SQLstring & SQLstring2 & " ) VALUES ( " & SQLstring3 & " )"

                        ' The INSERT uses the same connection and command type as the UPDATE, so
                        ' both paths end with the same wiring.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLstring
                    End With

                    ' An INSERT that breaks a key or a type conversion throws here. The order is
                    ' skipped through the Catch and gRowsAdded stays as it was.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsAdded, like gRowsUpdated, is not reset here and keeps counting from the
                    ' value it held on entry.
                    gRowsAdded += 1
                End If
                ' Progress counts only orders that were added or updated. A failed order is part
                ' of gtotalRecord but never counted. Example: with 10 orders and 1 failure, the
                ' last event reports 9 of 10.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only for orders whose header was stored, because a failure
                ' jumps to the Catch before these lines. They are the totals passed to
                ' ChildRecordEvent in the child passes.
                linkedtxnPopulatedCount += purchaseOrder.linkedTxnList.Count
                ' Example: three stored orders with 2, 0 and 5 direct lines leave this total at 7.
                ' The line pass then shows 7 as the second number of every line event.
                purchaseorderLinePopulatedCount += purchaseOrder.purchaseOrderLineRetList.Count
                ' An order with no groups adds 0 here, and the group pass skips that order
                ' entirely.
                purchaseorderLineGroupPopulatedCount += purchaseOrder.purchaseOrderLineGroupRetList.Count
            Catch ex As Exception
                ' A Nothing TxnID concatenates as empty, so the log line still forms.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & purchaseOrder.TxnID & ". " & SQLstring & " " & ex.Message, gMyName, False)
                ' Only the exception message goes to NewError. The statement text and the TxnID go
                ' only into the log line above.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "") 'add error into qb table
                ' Continue For is the last statement of the loop body, so it has the same effect
                ' as falling out of the Catch.
                Continue For
            End Try

        Next purchaseOrder

        ' With sub-table population off, only headers are written, and existing child rows are
        ' left as they are.
        If gSupportSubTablesPopulate = False Then
            ' Leaving here skips all three child passes, so no delete runs against linkedtxnret,
            ' purchaseorderlineret or purchaseorderlinegroupret.
            Exit Sub
        End If

        ' The child passes walk the whole list again. That includes orders whose header failed in
        ' the first pass, so their children are still deleted and rewritten. Each child table gets
        ' its own complete pass over all orders: linked transactions first, then lines, then
        ' groups with their lines.
        For Each purchaseOrder In _purchaseOrderList
            '--------------------------------------------------------------------LinkedTxn
            If purchaseOrder.linkedTxnList.Count > 0 Then

                ' Each order with linked transactions gets its own Try in this pass, so a failure
                ' in one order does not stop the linked transactions of the orders after it.
                Try
                    If gCancel Then
                        ' By this point every header has been tried. A cancel here leaves the
                        ' linked transactions of earlier orders rewritten and those of this and
                        ' later orders untouched, and the line and group passes never run.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The order's stored rows are deleted before its list is inserted again, so a
                    ' rerun does not duplicate them. This happens only for orders with at least
                    ' one linked transaction, and an order whose list is empty keeps whatever rows
                    ' it had. No transaction spans the delete and the inserts. If one insert
                    ' throws, the rows written before it stay, the rest of this order's list is
                    ' skipped, and the Catch logs the failure.
                    DeleteChildRecordFromDB("linkedtxnret", purchaseOrder.TxnID)
                    ' Raised after the delete, so the table is announced only once this order's
                    ' old rows are gone.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' The status text is the same for every order in this pass.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                    ' The counter restarts for each order, so the first number in each progress
                    ' event counts rows within the current order only.
                    Dim linkedtxnCount As Long = 0

                    ' The list is walked in order, and each entry becomes one INSERT of its own.
                    For Each linkedtxn In purchaseOrder.linkedTxnList
                        linkedtxnCount += 1
                        ' The event fires before the row is written, so its count includes the row
                        ' being tried. Example: if the third linked transaction fails, the last
                        ' event for that order has already reported 3.
                        RaiseEvent ChildRecordEvent(linkedtxnCount, linkedtxnPopulatedCount)

                        ' Cleared for each entry because the same lists serve every statement in
                        ' the method.
                        SQLstring2 = ""
                        SQLstring3 = ""

                        ' Each entry rebuilds its whole statement from this prefix, so no text
                        ' carries over from the previous entry.
                        SQLstring = "INSERT INTO linkedtxnret ( "

                        ' A new command for each row lets the parameter names repeat from row to
                        ' row without clashing.
                        commandSQL = New SqlClient.SqlCommand
                        With commandSQL
                            .Parameters.Clear()

                            ' TxnID is the only column without a leading comma, so this INSERT
                            ' parses only when it is present. The value is the linked entry's own
                            ' TxnID, not the order's.
                            If linkedtxn.TxnID <> "" Then
                                .Parameters.AddWithValue("@TxnID", linkedtxn.TxnID)
                                SQLstring2 = SQLstring2 & "TxnID"
                                SQLstring3 = SQLstring3 & "@TxnID"
                            End If
                            If linkedtxn.TxnType <> "" Then
                                ' TxnType is text passed unchanged and left out when empty.
                                .Parameters.AddWithValue("@TxnType", linkedtxn.TxnType)
                                SQLstring2 = SQLstring2 & ",TxnType"
                                SQLstring3 = SQLstring3 & ",@TxnType"
                            End If
                            ' The date is tested for emptiness before it is parsed, so an empty
                            ' TxnDate leaves the column out instead of throwing.
                            If linkedtxn.TxnDate <> "" Then
                                ' The linked transaction's date is parsed with the current
                                ' culture, and unreadable text stops this order's remaining linked
                                ' transactions.
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedtxn.TxnDate))
                                SQLstring2 = SQLstring2 & ",TxnDate"
                                SQLstring3 = SQLstring3 & ",@TxnDate"
                            End If
                            If linkedtxn.RefNumber <> "" Then
                                ' This is the linked transaction's own reference number, kept as
                                ' text with any leading zeros intact.
                                .Parameters.AddWithValue("@RefNumber", linkedtxn.RefNumber)
                                SQLstring2 = SQLstring2 & ",RefNumber"
                                SQLstring3 = SQLstring3 & ",@RefNumber"
                            End If
                            If linkedtxn.LinkType <> "" Then
                                ' LinkType is text passed unchanged and left out when empty.
                                .Parameters.AddWithValue("@LinkType", linkedtxn.LinkType)
                                SQLstring2 = SQLstring2 & ",LinkType"
                                SQLstring3 = SQLstring3 & ",@LinkType"
                            End If
                            If linkedtxn.Amount <> "" Then
                                ' Amount is parsed with the current culture. Where the comma is
                                ' the decimal separator, "1.50" reads as 150.
                                .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedtxn.Amount))
                                SQLstring2 = SQLstring2 & ",Amount"
                                SQLstring3 = SQLstring3 & ",@Amount"
                            End If
                            ' The row's link to its order is the PARENT_IDKEY carried by the
                            ' linked entry. It is not purchaseOrder.TxnID, which is the key the
                            ' delete above uses.
                            If linkedtxn.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", linkedtxn.PARENT_IDKEY)
                                SQLstring2 = SQLstring2 & ",PARENT_IDKEY"
                                SQLstring3 = SQLstring3 & ",@PARENT_IDKEY"
                            End If
                            ' -1 marks a sequence number that was not set, and any other value,
                            ' including 0, is written. It is sent as text, and SQL Server converts
                            ' it to the column's type.
                            If linkedtxn.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", linkedtxn.SeqNum.ToString)
                                SQLstring2 = SQLstring2 & ",SeqNum"
                                SQLstring3 = SQLstring3 & ",@SeqNum"
                            End If

                            ' Example: an entry with TxnID, TxnType and Amount gives "INSERT INTO
                            ' linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                            ' @TxnID,@TxnType,@Amount )". Unlike the header and line inserts, this
                            ' one names no custom fields, so its lists hold only the fields
                            ' present.
                            SQLstring = SQLstring & SQLstring2 & " ) VALUES ( " & SQLstring3 & " )"

                            ' Each linked row uses the same connection as the header statements.
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = SQLstring
                        End With

                        ' Each row is sent on its own, so a failure stops at this row and the
                        ' earlier rows stay.
                        commandSQL.ExecuteNonQuery()
                        ' The command is released after each row, and the connection stays open
                        ' for the next one.
                        commandSQL.Dispose()
                    Next linkedtxn

                    ' The empty name marks the end of this order's linked transactions.
                    RaiseEvent ChildTableEvent("")
                Catch ex As Exception
                    ' An error here stops only this order's linked transactions. The pass
                    ' continues with the next order.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & purchaseOrder.TxnID & ". " & SQLstring & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "") 'add error into qb table
                End Try
            End If
        Next purchaseOrder

        '--------------------------------------------------------------------PurchaseOrderLineRet
        For Each purchaseOrder In _purchaseOrderList
            ' The Count test sits outside the Try, so every line list must exist. An order with an
            ' empty list is passed over before any delete or cancel check.
            If purchaseOrder.purchaseOrderLineRetList.Count > 0 Then
                ' Each order has its own Try in this pass, so a failing line stops only that
                ' order's remaining lines.
                Try
                    ' A cancel in this pass stops it at the current order. The group pass never
                    ' runs, so no order gets its groups rewritten.
                    If gCancel Then
                        ' The cancel is checked only for orders that have direct lines, since
                        ' orders without them never reach this test.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' The lines use the same delete-then-insert as the linked transactions. It
                    ' runs only when the order has lines, and no transaction spans it, so a
                    ' failing line leaves the lines before it in place and skips the rest.
                    DeleteChildRecordFromDB("purchaseorderlineret", purchaseOrder.TxnID)
                    ' Raised after the delete, announcing the line table for this order.
                    RaiseEvent ChildTableEvent("PurchaseOrderLineRet")
                    RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineRet")

                    ' Declared inside the Try, so the count restarts at 0 for each order.
                    Dim purchaseOrderLineRetCount As Long = 0

                    ' This pass writes only the order's own purchaseOrderLineRetList. Each group's
                    ' purchaseOrderLineRetList goes into the same purchaseorderlineret table in
                    ' the group pass.
                    For Each purchaseorderLine In purchaseOrder.purchaseOrderLineRetList
                        purchaseOrderLineRetCount += 1
                        ' Reported against the direct-line total from the header pass. Example:
                        ' with a total of 7, the second line of any order reports 2 of 7.
                        RaiseEvent ChildRecordEvent(purchaseOrderLineRetCount, purchaseorderLinePopulatedCount)

                        SQLstring2 = ""
                        SQLstring3 = ""

                        ' Each line rebuilds its statement from this prefix after the lists are
                        ' cleared above.
                        SQLstring = "INSERT INTO purchaseorderlineret ( "

                        commandSQL = New SqlClient.SqlCommand
                        With commandSQL
                            .Parameters.Clear()

                            ' TxnLineID is the only column without a leading comma, so this INSERT
                            ' parses only when the line has one.
                            If purchaseorderLine.TxnLineID <> "" Then
                                .Parameters.AddWithValue("@TxnLineID", purchaseorderLine.TxnLineID)
                                SQLstring2 = SQLstring2 & "TxnLineID"
                                SQLstring3 = SQLstring3 & "@TxnLineID"
                            End If
                            If purchaseorderLine.ItemRef_ListID <> "" Then
                                ' The item reference pair is inserted only when present, and each
                                ' half is tested on its own.
                                .Parameters.AddWithValue("@ItemRef_ListID", purchaseorderLine.ItemRef_ListID)
                                SQLstring2 = SQLstring2 & ",ItemRef_ListID"
                                SQLstring3 = SQLstring3 & ",@ItemRef_ListID"
                            End If
                            If purchaseorderLine.ItemRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemRef_FullName", purchaseorderLine.ItemRef_FullName)
                                SQLstring2 = SQLstring2 & ",ItemRef_FullName"
                                SQLstring3 = SQLstring3 & ",@ItemRef_FullName"
                            End If
                            If purchaseorderLine.ManufacturerPartNumber <> "" Then
                                ' The manufacturer part number is text and is not parsed.
                                .Parameters.AddWithValue("@ManufacturerPartNumber", purchaseorderLine.ManufacturerPartNumber)
                                SQLstring2 = SQLstring2 & ",ManufacturerPartNumber"
                                SQLstring3 = SQLstring3 & ",@ManufacturerPartNumber"
                            End If
                            ' DESC is a T-SQL keyword, so the column name needs the brackets. The
                            ' parameter uses a different name from the column.
                            If purchaseorderLine.Desc <> "" Then
                                .Parameters.AddWithValue("@FooDesc", purchaseorderLine.Desc)
                                SQLstring2 = SQLstring2 & ",[Desc]"
                                SQLstring3 = SQLstring3 & ",@FooDesc"
                            End If
                            If purchaseorderLine.Quantity <> "" Then
                                ' Quantity, Amount, ReceivedQuantity and UnbilledQuantity all pass
                                ' through Convert.ToDecimal under the current culture, with the
                                ' same separator behaviour as the header amounts.
                                .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseorderLine.Quantity))
                                SQLstring2 = SQLstring2 & ",Quantity"
                                SQLstring3 = SQLstring3 & ",@Quantity"
                            End If
                            If purchaseorderLine.UnitOfMeasure <> "" Then
                                ' The unit of measure is text and is stored as given.
                                .Parameters.AddWithValue("@UnitOfMeasure", purchaseorderLine.UnitOfMeasure)
                                SQLstring2 = SQLstring2 & ",UnitOfMeasure"
                                SQLstring3 = SQLstring3 & ",@UnitOfMeasure"
                            End If
                            If purchaseorderLine.OverrideUOMSetRef_ListID <> "" Then
                                ' The override unit-of-measure set pair is tested half by half,
                                ' like the other references.
                                .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", purchaseorderLine.OverrideUOMSetRef_ListID)
                                SQLstring2 = SQLstring2 & ",OverrideUOMSetRef_ListID"
                                SQLstring3 = SQLstring3 & ",@OverrideUOMSetRef_ListID"
                            End If
                            If purchaseorderLine.OverrideUOMSetRef_FullName <> "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", purchaseorderLine.OverrideUOMSetRef_FullName)
                                SQLstring2 = SQLstring2 & ",OverrideUOMSetRef_FullName"
                                SQLstring3 = SQLstring3 & ",@OverrideUOMSetRef_FullName"
                            End If
                            If purchaseorderLine.Rate <> "" Then
                                ' A percentage rate such as "5%" cannot pass Convert.ToDecimal, so
                                ' it is sent as text. Any other value is parsed as a decimal
                                ' first. Example: "12.75" becomes 12.75 under a culture whose
                                ' decimal separator is the period.
                                If purchaseorderLine.Rate.Contains("%") = True Then
                                    ' The parameter carries the text with its percent sign.
                                    ' Whether the Rate column accepts it depends on that column's
                                    ' type on the server. A numeric column rejects it there, and
                                    ' this order's remaining lines are then skipped.
                                    .Parameters.AddWithValue("@Rate", purchaseorderLine.Rate)
                                Else
                                    ' A rate without "%" is sent as a decimal, under the same
                                    ' culture rules as the other amounts.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(purchaseorderLine.Rate))
                                End If
                                SQLstring2 = SQLstring2 & ",Rate"
                                SQLstring3 = SQLstring3 & ",@Rate"
                            End If
                            If purchaseorderLine.ClassRef_ListID <> "" Then
                                ' The line's class reference is stored per line, apart from the
                                ' header's class reference.
                                .Parameters.AddWithValue("@ClassRef_ListID", purchaseorderLine.ClassRef_ListID)
                                SQLstring2 = SQLstring2 & ",ClassRef_ListID"
                                SQLstring3 = SQLstring3 & ",@ClassRef_ListID"
                            End If
                            If purchaseorderLine.ClassRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ClassRef_FullName", purchaseorderLine.ClassRef_FullName)
                                SQLstring2 = SQLstring2 & ",ClassRef_FullName"
                                SQLstring3 = SQLstring3 & ",@ClassRef_FullName"
                            End If
                            If purchaseorderLine.Amount <> "" Then
                                ' The line amount is parsed as a decimal. Nothing here compares it
                                ' with Quantity times Rate.
                                .Parameters.AddWithValue("@Amount", Convert.ToDecimal(purchaseorderLine.Amount))
                                SQLstring2 = SQLstring2 & ",Amount"
                                SQLstring3 = SQLstring3 & ",@Amount"
                            End If
                            If purchaseorderLine.CustomerRef_ListID <> "" Then
                                ' The customer reference pair is tested half by half and left out
                                ' when empty.
                                .Parameters.AddWithValue("@CustomerRef_ListID", purchaseorderLine.CustomerRef_ListID)
                                SQLstring2 = SQLstring2 & ",CustomerRef_ListID"
                                SQLstring3 = SQLstring3 & ",@CustomerRef_ListID"
                            End If
                            If purchaseorderLine.CustomerRef_FullName <> "" Then
                                .Parameters.AddWithValue("@CustomerRef_FullName", purchaseorderLine.CustomerRef_FullName)
                                SQLstring2 = SQLstring2 & ",CustomerRef_FullName"
                                SQLstring3 = SQLstring3 & ",@CustomerRef_FullName"
                            End If
                            If purchaseorderLine.ServiceDate <> "" Then
                                ' ServiceDate is parsed with the current culture. An unreadable
                                ' date stops this order's remaining lines.
                                .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseorderLine.ServiceDate))
                                SQLstring2 = SQLstring2 & ",ServiceDate"
                                SQLstring3 = SQLstring3 & ",@ServiceDate"
                            End If
                            If purchaseorderLine.SalesTaxCodeRef_ListID <> "" Then
                                ' The line's sales tax code pair is inserted only when present.
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseorderLine.SalesTaxCodeRef_ListID)
                                SQLstring2 = SQLstring2 & ",SalesTaxCodeRef_ListID"
                                SQLstring3 = SQLstring3 & ",@SalesTaxCodeRef_ListID"
                            End If
                            If purchaseorderLine.SalesTaxCodeRef_FullName <> "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseorderLine.SalesTaxCodeRef_FullName)
                                SQLstring2 = SQLstring2 & ",SalesTaxCodeRef_FullName"
                                SQLstring3 = SQLstring3 & ",@SalesTaxCodeRef_FullName"
                            End If
                            If purchaseorderLine.ReceivedQuantity <> "" Then
                                ' ReceivedQuantity is parsed as a decimal under the current
                                ' culture.
                                .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(purchaseorderLine.ReceivedQuantity))
                                SQLstring2 = SQLstring2 & ",ReceivedQuantity"
                                SQLstring3 = SQLstring3 & ",@ReceivedQuantity"
                            End If
                            If purchaseorderLine.IsBilled <> "" Then
                                ' IsBilled and IsManuallyClosed accept only "True" or "False". Any
                                ' other text throws and stops this order's remaining lines.
                                .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(purchaseorderLine.IsBilled))
                                SQLstring2 = SQLstring2 & ",IsBilled"
                                SQLstring3 = SQLstring3 & ",@IsBilled"
                            End If
                            If purchaseorderLine.Other1 <> "" Then
                                ' Other1 and Other2 are free text, left out of the line insert
                                ' when empty.
                                .Parameters.AddWithValue("@Other1", purchaseorderLine.Other1)
                                SQLstring2 = SQLstring2 & ",Other1"
                                SQLstring3 = SQLstring3 & ",@Other1"
                            End If
                            If purchaseorderLine.Other2 <> "" Then
                                .Parameters.AddWithValue("@Other2", purchaseorderLine.Other2)
                                SQLstring2 = SQLstring2 & ",Other2"
                                SQLstring3 = SQLstring3 & ",@Other2"
                            End If
                            If purchaseorderLine.IsManuallyClosed <> "" Then
                                .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseorderLine.IsManuallyClosed))
                                SQLstring2 = SQLstring2 & ",IsManuallyClosed"
                                SQLstring3 = SQLstring3 & ",@IsManuallyClosed"
                            End If
                            If purchaseorderLine.UnbilledQuantity <> "" Then
                                ' UnbilledQuantity is parsed as a decimal, the same as the other
                                ' line quantities.
                                .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(purchaseorderLine.UnbilledQuantity))
                                SQLstring2 = SQLstring2 & ",UnbilledQuantity"
                                SQLstring3 = SQLstring3 & ",@UnbilledQuantity"
                            End If
                            If purchaseorderLine.InvSiteLocRef_ListID <> "" Then
                                ' The line's site-location pair is inserted only when present.
                                .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseorderLine.InvSiteLocRef_ListID)
                                SQLstring2 = SQLstring2 & ",InvSiteLocRef_ListID"
                                SQLstring3 = SQLstring3 & ",@InvSiteLocRef_ListID"
                            End If
                            If purchaseorderLine.InvSiteLocRef_FullName <> "" Then
                                .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseorderLine.InvSiteLocRef_FullName)
                                SQLstring2 = SQLstring2 & ",InvSiteLocRef_FullName"
                                SQLstring3 = SQLstring3 & ",@InvSiteLocRef_FullName"
                            End If
                            ' As in the header INSERT, the custom fields are always listed and are
                            ' NULL when empty.
                            If purchaseorderLine.CustomField1 <> "" Then
                                .Parameters.AddWithValue("@CustomField1", purchaseorderLine.CustomField1)
                            Else
                                .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField1"
                            SQLstring3 = SQLstring3 & ",@CustomField1"
                            If purchaseorderLine.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", purchaseorderLine.CustomField2)
                            Else
                                .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField2"
                            SQLstring3 = SQLstring3 & ",@CustomField2"
                            If purchaseorderLine.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", purchaseorderLine.CustomField3)
                            Else
                                .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField3"
                            SQLstring3 = SQLstring3 & ",@CustomField3"
                            If purchaseorderLine.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", purchaseorderLine.CustomField4)
                            Else
                                .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField4"
                            SQLstring3 = SQLstring3 & ",@CustomField4"
                            If purchaseorderLine.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", purchaseorderLine.CustomField5)
                            Else
                                .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField5"
                            SQLstring3 = SQLstring3 & ",@CustomField5"
                            If purchaseorderLine.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", purchaseorderLine.CustomField6)
                            Else
                                .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField6"
                            SQLstring3 = SQLstring3 & ",@CustomField6"
                            If purchaseorderLine.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", purchaseorderLine.CustomField7)
                            Else
                                .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField7"
                            SQLstring3 = SQLstring3 & ",@CustomField7"
                            If purchaseorderLine.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", purchaseorderLine.CustomField8)
                            Else
                                .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField8"
                            SQLstring3 = SQLstring3 & ",@CustomField8"
                            If purchaseorderLine.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", purchaseorderLine.CustomField9)
                            Else
                                .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField9"
                            SQLstring3 = SQLstring3 & ",@CustomField9"
                            If purchaseorderLine.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", purchaseorderLine.CustomField10)
                            Else
                                .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField10"
                            SQLstring3 = SQLstring3 & ",@CustomField10"
                            If purchaseorderLine.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", purchaseorderLine.CustomField11)
                            Else
                                .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField11"
                            SQLstring3 = SQLstring3 & ",@CustomField11"
                            If purchaseorderLine.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", purchaseorderLine.CustomField12)
                            Else
                                .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField12"
                            SQLstring3 = SQLstring3 & ",@CustomField12"
                            If purchaseorderLine.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", purchaseorderLine.CustomField13)
                            Else
                                .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField13"
                            SQLstring3 = SQLstring3 & ",@CustomField13"
                            If purchaseorderLine.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", purchaseorderLine.CustomField14)
                            Else
                                .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField14"
                            SQLstring3 = SQLstring3 & ",@CustomField14"
                            If purchaseorderLine.CustomField15 <> "" Then
                                .Parameters.AddWithValue("@CustomField15", purchaseorderLine.CustomField15)
                            Else
                                .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField15"
                            SQLstring3 = SQLstring3 & ",@CustomField15"
                            ' PARENT_IDKEY comes from the line itself, not from the order's TxnID
                            ' used by the delete above.
                            If purchaseorderLine.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", purchaseorderLine.PARENT_IDKEY)
                                SQLstring2 = SQLstring2 & ",PARENT_IDKEY"
                                SQLstring3 = SQLstring3 & ",@PARENT_IDKEY"
                            End If
                            ' GroupPARENT_IDKEY is written only when the line carries one.
                            ' Otherwise the column takes the table's default.
                            If purchaseorderLine.GroupPARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseorderLine.GroupPARENT_IDKEY)
                                SQLstring2 = SQLstring2 & ",GroupPARENT_IDKEY"
                                SQLstring3 = SQLstring3 & ",@GroupPARENT_IDKEY"
                            End If
                            ' A SeqNum of -1 leaves the column out. 0 or any other value is
                            ' written as text, the same as for linked transactions.
                            If purchaseorderLine.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", purchaseorderLine.SeqNum.ToString)
                                SQLstring2 = SQLstring2 & ",SeqNum"
                                SQLstring3 = SQLstring3 & ",@SeqNum"
                            End If

                            ' Example: a line with only TxnLineID and Quantity still names all
                            ' fifteen custom fields, giving "INSERT INTO purchaseorderlineret (
                            ' TxnLineID,Quantity,CustomField1,...,CustomField15 ) VALUES (
                            ' @TxnLineID,@Quantity,@CustomField1,...,@CustomField15 )".
                            SQLstring = SQLstring & SQLstring2 & " ) VALUES ( " & SQLstring3 & " )"

                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = SQLstring
                        End With

                        commandSQL.ExecuteNonQuery()
                        ' The command is released after each line, and the connection stays open
                        ' for the next statement.
                        commandSQL.Dispose()

                    Next purchaseorderLine

                    ' Raised once the order's last direct line is written. It carries the table
                    ' name, while the other two passes send the empty name at this point.
                    RaiseEvent ChildTableEvent("PurchaseOrderLineRet")
                Catch ex As Exception
                    ' An error here stops only this order's lines. The lines already written for
                    ' it stay, and the pass continues with the next order.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & purchaseOrder.TxnID & ". " & SQLstring & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "") 'add error into qb table
                End Try
            End If
        Next purchaseOrder

        '--------------------------------------------------------------------PurchaseOrderLineGroupRet
        For Each purchaseOrder In _purchaseOrderList
            ' As in the line pass, this test sits outside the Try, and an order without groups is
            ' skipped before any delete.
            If purchaseOrder.purchaseOrderLineGroupRetList.Count > 0 Then
                Try
                    ' A cancel here leaves the earlier orders' groups rewritten and the later
                    ' orders' groups as they were.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Group rows are deleted and rewritten like the other child tables, and only
                    ' for orders that carry at least one group.
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", purchaseOrder.TxnID)
                    ' Raised after the group rows for this order have been deleted.
                    RaiseEvent ChildTableEvent("PurchaseOrderLineGroupRet")
                    RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineGroupRet")

                    ' Declared inside the Try, so the numbering restarts at 0 for each order.
                    Dim purchaseorderlineGroupCount As Long = 0

                    ' For each group the group row is inserted first, then that group's stored
                    ' lines are cleared and rewritten. If the group insert throws, its lines are
                    ' neither cleared nor rewritten, and the order's remaining groups are skipped.
                    For Each purchaseorderLineGroup In purchaseOrder.purchaseOrderLineGroupRetList
                        ' Incremented once for the group itself, before the group's event and
                        ' before any of its lines.
                        purchaseorderlineGroupCount += 1
                        ' Groups report against the group total. The lines inside them report
                        ' against the line total.
                        RaiseEvent ChildRecordEvent(purchaseorderlineGroupCount, purchaseorderLineGroupPopulatedCount)

                        SQLstring2 = ""
                        SQLstring3 = ""

                        SQLstring = "INSERT INTO purchaseorderlinegroupret ( "

                        commandSQL = New SqlClient.SqlCommand
                        With commandSQL
                            .Parameters.Clear()

                            ' As in the other child inserts, TxnLineID is the only column without
                            ' a leading comma, so the list parses only when it is present.
                            If purchaseorderLineGroup.TxnLineID <> "" Then
                                .Parameters.AddWithValue("@TxnLineID", purchaseorderLineGroup.TxnLineID)
                                SQLstring2 = SQLstring2 & "TxnLineID"
                                SQLstring3 = SQLstring3 & "@TxnLineID"
                            End If
                            If purchaseorderLineGroup.ItemGroupRef_ListID <> "" Then
                                ' The item group reference pair is inserted only when present,
                                ' half by half.
                                .Parameters.AddWithValue("@ItemGroupRef_ListID", purchaseorderLineGroup.ItemGroupRef_ListID)
                                SQLstring2 = SQLstring2 & ",ItemGroupRef_ListID"
                                SQLstring3 = SQLstring3 & ",@ItemGroupRef_ListID"
                            End If
                            If purchaseorderLineGroup.ItemGroupRef_FullName <> "" Then
                                .Parameters.AddWithValue("@ItemGroupRef_FullName", purchaseorderLineGroup.ItemGroupRef_FullName)
                                SQLstring2 = SQLstring2 & ",ItemGroupRef_FullName"
                                SQLstring3 = SQLstring3 & ",@ItemGroupRef_FullName"
                            End If
                            If purchaseorderLineGroup.Desc <> "" Then
                                ' The group's Desc uses the same bracketed column and differently
                                ' named parameter as the line inserts.
                                .Parameters.AddWithValue("@FooDesc", purchaseorderLineGroup.Desc)
                                SQLstring2 = SQLstring2 & ",[Desc]"
                                SQLstring3 = SQLstring3 & ",@FooDesc"
                            End If
                            If purchaseorderLineGroup.Quantity <> "" Then
                                ' The group quantity is parsed as a decimal under the current
                                ' culture.
                                .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseorderLineGroup.Quantity))
                                SQLstring2 = SQLstring2 & ",Quantity"
                                SQLstring3 = SQLstring3 & ",@Quantity"
                            End If
                            ' IsPrintItemsInGroup accepts only "True" or "False". Anything else
                            ' throws and stops this order's remaining groups.
                            If purchaseorderLineGroup.IsPrintItemsInGroup <> "" Then
                                .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(purchaseorderLineGroup.IsPrintItemsInGroup))
                                SQLstring2 = SQLstring2 & ",IsPrintItemsInGroup"
                                SQLstring3 = SQLstring3 & ",@IsPrintItemsInGroup"
                            End If
                            If purchaseorderLineGroup.TotalAmount <> "" Then
                                ' The group total is parsed as a decimal. Nothing sums the group's
                                ' lines to check it.
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseorderLineGroup.TotalAmount))
                                SQLstring2 = SQLstring2 & ",TotalAmount"
                                SQLstring3 = SQLstring3 & ",@TotalAmount"
                            End If
                            If purchaseorderLineGroup.ServiceDate <> "" Then
                                ' The group's ServiceDate is parsed with the current culture, and
                                ' unreadable text stops the order's remaining groups.
                                .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseorderLineGroup.ServiceDate))
                                SQLstring2 = SQLstring2 & ",ServiceDate"
                                SQLstring3 = SQLstring3 & ",@ServiceDate"
                            End If
                            ' The group's custom fields are always listed and are NULL when empty,
                            ' the same as for lines and headers.
                            If purchaseorderLineGroup.CustomField1 <> "" Then
                                .Parameters.AddWithValue("@CustomField1", purchaseorderLineGroup.CustomField1)
                            Else
                                .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField1"
                            SQLstring3 = SQLstring3 & ",@CustomField1"
                            If purchaseorderLineGroup.CustomField2 <> "" Then
                                .Parameters.AddWithValue("@CustomField2", purchaseorderLineGroup.CustomField2)
                            Else
                                .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField2"
                            SQLstring3 = SQLstring3 & ",@CustomField2"
                            If purchaseorderLineGroup.CustomField3 <> "" Then
                                .Parameters.AddWithValue("@CustomField3", purchaseorderLineGroup.CustomField3)
                            Else
                                .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField3"
                            SQLstring3 = SQLstring3 & ",@CustomField3"
                            If purchaseorderLineGroup.CustomField4 <> "" Then
                                .Parameters.AddWithValue("@CustomField4", purchaseorderLineGroup.CustomField4)
                            Else
                                .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField4"
                            SQLstring3 = SQLstring3 & ",@CustomField4"
                            If purchaseorderLineGroup.CustomField5 <> "" Then
                                .Parameters.AddWithValue("@CustomField5", purchaseorderLineGroup.CustomField5)
                            Else
                                .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField5"
                            SQLstring3 = SQLstring3 & ",@CustomField5"
                            If purchaseorderLineGroup.CustomField6 <> "" Then
                                .Parameters.AddWithValue("@CustomField6", purchaseorderLineGroup.CustomField6)
                            Else
                                .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField6"
                            SQLstring3 = SQLstring3 & ",@CustomField6"
                            If purchaseorderLineGroup.CustomField7 <> "" Then
                                .Parameters.AddWithValue("@CustomField7", purchaseorderLineGroup.CustomField7)
                            Else
                                .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField7"
                            SQLstring3 = SQLstring3 & ",@CustomField7"
                            If purchaseorderLineGroup.CustomField8 <> "" Then
                                .Parameters.AddWithValue("@CustomField8", purchaseorderLineGroup.CustomField8)
                            Else
                                .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField8"
                            SQLstring3 = SQLstring3 & ",@CustomField8"
                            If purchaseorderLineGroup.CustomField9 <> "" Then
                                .Parameters.AddWithValue("@CustomField9", purchaseorderLineGroup.CustomField9)
                            Else
                                .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField9"
                            SQLstring3 = SQLstring3 & ",@CustomField9"
                            If purchaseorderLineGroup.CustomField10 <> "" Then
                                .Parameters.AddWithValue("@CustomField10", purchaseorderLineGroup.CustomField10)
                            Else
                                .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField10"
                            SQLstring3 = SQLstring3 & ",@CustomField10"
                            If purchaseorderLineGroup.CustomField11 <> "" Then
                                .Parameters.AddWithValue("@CustomField11", purchaseorderLineGroup.CustomField11)
                            Else
                                .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField11"
                            SQLstring3 = SQLstring3 & ",@CustomField11"
                            If purchaseorderLineGroup.CustomField12 <> "" Then
                                .Parameters.AddWithValue("@CustomField12", purchaseorderLineGroup.CustomField12)
                            Else
                                .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField12"
                            SQLstring3 = SQLstring3 & ",@CustomField12"
                            If purchaseorderLineGroup.CustomField13 <> "" Then
                                .Parameters.AddWithValue("@CustomField13", purchaseorderLineGroup.CustomField13)
                            Else
                                .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField13"
                            SQLstring3 = SQLstring3 & ",@CustomField13"
                            If purchaseorderLineGroup.CustomField14 <> "" Then
                                .Parameters.AddWithValue("@CustomField14", purchaseorderLineGroup.CustomField14)
                            Else
                                .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField14"
                            SQLstring3 = SQLstring3 & ",@CustomField14"
                            If purchaseorderLineGroup.CustomField15 <> "" Then
                                .Parameters.AddWithValue("@CustomField15", purchaseorderLineGroup.CustomField15)
                            Else
                                .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                            End If
                            SQLstring2 = SQLstring2 & ",CustomField15"
                            SQLstring3 = SQLstring3 & ",@CustomField15"
                            ' The group's PARENT_IDKEY comes from the group object, not from the
                            ' order's TxnID used by the delete above.
                            If purchaseorderLineGroup.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", purchaseorderLineGroup.PARENT_IDKEY)
                                SQLstring2 = SQLstring2 & ",PARENT_IDKEY"
                                SQLstring3 = SQLstring3 & ",@PARENT_IDKEY"
                            End If
                            ' The group's GroupPARENT_IDKEY also comes from the group object, and
                            ' it is left out when empty.
                            If purchaseorderLineGroup.GroupPARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseorderLineGroup.GroupPARENT_IDKEY)
                                SQLstring2 = SQLstring2 & ",GroupPARENT_IDKEY"
                                SQLstring3 = SQLstring3 & ",@GroupPARENT_IDKEY"
                            End If
                            ' -1 marks an unset sequence number, and any other value is sent as
                            ' text.
                            If purchaseorderLineGroup.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", purchaseorderLineGroup.SeqNum.ToString)
                                SQLstring2 = SQLstring2 & ",SeqNum"
                                SQLstring3 = SQLstring3 & ",@SeqNum"
                            End If

                            ' Example: a group with TxnLineID and ItemGroupRef_ListID gives
                            ' "INSERT INTO purchaseorderlinegroupret (
                            ' TxnLineID,ItemGroupRef_ListID,CustomField1,...,CustomField15 )
                            ' VALUES (
                            ' @TxnLineID,@ItemGroupRef_ListID,@CustomField1,...,@CustomField15 )".
                            SQLstring = SQLstring & SQLstring2 & " ) VALUES ( " & SQLstring3 & " )"

                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = SQLstring
                        End With

                        commandSQL.ExecuteNonQuery()
                        ' The group's command is released before the group's lines are cleared and
                        ' written.
                        commandSQL.Dispose()
                        ' Called once per group with the group's TxnLineID rather than the order's
                        ' TxnID. It runs after the group row is inserted and before any of the
                        ' group's lines are.
                        DeleteChildGroupRecordFromDB("purchaseorderlineret", purchaseorderLineGroup.TxnLineID)

                        ' The group's lines are written in list order after the group row, one
                        ' INSERT each.
                        For Each purchaseorderLine In purchaseorderLineGroup.purchaseOrderLineRetList
                            ' One counter covers both groups and their lines. Example: a first
                            ' group with three lines reports 1 for the group and 2 to 4 for its
                            ' lines, and the next group reports 5. Lines report against the line
                            ' total, groups against the group total.
                            purchaseorderlineGroupCount += 1
                            RaiseEvent ChildRecordEvent(purchaseorderlineGroupCount, purchaseorderLinePopulatedCount)

                            SQLstring2 = ""
                            SQLstring3 = ""

                            SQLstring = "INSERT INTO purchaseorderlineret ( "

                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' This block repeats the field mapping of the line pass above,
                                ' column for column, into the same table. Any column added or
                                ' changed there must be changed here too, or grouped and ungrouped
                                ' lines will be stored differently.
                                If purchaseorderLine.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", purchaseorderLine.TxnLineID)
                                    SQLstring2 = SQLstring2 & "TxnLineID"
                                    SQLstring3 = SQLstring3 & "@TxnLineID"
                                End If
                                If purchaseorderLine.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", purchaseorderLine.ItemRef_ListID)
                                    SQLstring2 = SQLstring2 & ",ItemRef_ListID"
                                    SQLstring3 = SQLstring3 & ",@ItemRef_ListID"
                                End If
                                If purchaseorderLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", purchaseorderLine.ItemRef_FullName)
                                    SQLstring2 = SQLstring2 & ",ItemRef_FullName"
                                    SQLstring3 = SQLstring3 & ",@ItemRef_FullName"
                                End If
                                If purchaseorderLine.ManufacturerPartNumber <> "" Then
                                    .Parameters.AddWithValue("@ManufacturerPartNumber", purchaseorderLine.ManufacturerPartNumber)
                                    SQLstring2 = SQLstring2 & ",ManufacturerPartNumber"
                                    SQLstring3 = SQLstring3 & ",@ManufacturerPartNumber"
                                End If
                                If purchaseorderLine.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", purchaseorderLine.Desc)
                                    SQLstring2 = SQLstring2 & ",[Desc]"
                                    SQLstring3 = SQLstring3 & ",@FooDesc"
                                End If
                                If purchaseorderLine.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseorderLine.Quantity))
                                    SQLstring2 = SQLstring2 & ",Quantity"
                                    SQLstring3 = SQLstring3 & ",@Quantity"
                                End If
                                If purchaseorderLine.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", purchaseorderLine.UnitOfMeasure)
                                    SQLstring2 = SQLstring2 & ",UnitOfMeasure"
                                    SQLstring3 = SQLstring3 & ",@UnitOfMeasure"
                                End If
                                If purchaseorderLine.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", purchaseorderLine.OverrideUOMSetRef_ListID)
                                    SQLstring2 = SQLstring2 & ",OverrideUOMSetRef_ListID"
                                    SQLstring3 = SQLstring3 & ",@OverrideUOMSetRef_ListID"
                                End If
                                If purchaseorderLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", purchaseorderLine.OverrideUOMSetRef_FullName)
                                    SQLstring2 = SQLstring2 & ",OverrideUOMSetRef_FullName"
                                    SQLstring3 = SQLstring3 & ",@OverrideUOMSetRef_FullName"
                                End If
                                If purchaseorderLine.Rate <> "" Then
                                    ' Same rule as in the line pass: a rate containing "%" is sent
                                    ' as text, and any other rate is parsed as a decimal first.
                                    If purchaseorderLine.Rate.Contains("%") = True Then
                                        ' As in the line pass, a percent rate is sent as unchanged
                                        ' text.
                                        .Parameters.AddWithValue("@Rate", purchaseorderLine.Rate)
                                    Else
                                        ' Any other rate is parsed as a decimal before it is sent.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(purchaseorderLine.Rate))
                                    End If
                                    SQLstring2 = SQLstring2 & ",Rate"
                                    SQLstring3 = SQLstring3 & ",@Rate"
                                End If
                                If purchaseorderLine.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", purchaseorderLine.ClassRef_ListID)
                                    SQLstring2 = SQLstring2 & ",ClassRef_ListID"
                                    SQLstring3 = SQLstring3 & ",@ClassRef_ListID"
                                End If
                                If purchaseorderLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", purchaseorderLine.ClassRef_FullName)
                                    SQLstring2 = SQLstring2 & ",ClassRef_FullName"
                                    SQLstring3 = SQLstring3 & ",@ClassRef_FullName"
                                End If
                                If purchaseorderLine.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(purchaseorderLine.Amount))
                                    SQLstring2 = SQLstring2 & ",Amount"
                                    SQLstring3 = SQLstring3 & ",@Amount"
                                End If
                                If purchaseorderLine.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", purchaseorderLine.CustomerRef_ListID)
                                    SQLstring2 = SQLstring2 & ",CustomerRef_ListID"
                                    SQLstring3 = SQLstring3 & ",@CustomerRef_ListID"
                                End If
                                If purchaseorderLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", purchaseorderLine.CustomerRef_FullName)
                                    SQLstring2 = SQLstring2 & ",CustomerRef_FullName"
                                    SQLstring3 = SQLstring3 & ",@CustomerRef_FullName"
                                End If
                                If purchaseorderLine.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseorderLine.ServiceDate))
                                    SQLstring2 = SQLstring2 & ",ServiceDate"
                                    SQLstring3 = SQLstring3 & ",@ServiceDate"
                                End If
                                If purchaseorderLine.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseorderLine.SalesTaxCodeRef_ListID)
                                    SQLstring2 = SQLstring2 & ",SalesTaxCodeRef_ListID"
                                    SQLstring3 = SQLstring3 & ",@SalesTaxCodeRef_ListID"
                                End If
                                If purchaseorderLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseorderLine.SalesTaxCodeRef_FullName)
                                    SQLstring2 = SQLstring2 & ",SalesTaxCodeRef_FullName"
                                    SQLstring3 = SQLstring3 & ",@SalesTaxCodeRef_FullName"
                                End If
                                If purchaseorderLine.ReceivedQuantity <> "" Then
                                    .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(purchaseorderLine.ReceivedQuantity))
                                    SQLstring2 = SQLstring2 & ",ReceivedQuantity"
                                    SQLstring3 = SQLstring3 & ",@ReceivedQuantity"
                                End If
                                If purchaseorderLine.IsBilled <> "" Then
                                    ' An IsBilled that is neither "True" nor "False" stops the
                                    ' rest of this group's lines and the order's remaining groups.
                                    .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(purchaseorderLine.IsBilled))
                                    SQLstring2 = SQLstring2 & ",IsBilled"
                                    SQLstring3 = SQLstring3 & ",@IsBilled"
                                End If
                                If purchaseorderLine.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", purchaseorderLine.Other1)
                                    SQLstring2 = SQLstring2 & ",Other1"
                                    SQLstring3 = SQLstring3 & ",@Other1"
                                End If
                                If purchaseorderLine.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", purchaseorderLine.Other2)
                                    SQLstring2 = SQLstring2 & ",Other2"
                                    SQLstring3 = SQLstring3 & ",@Other2"
                                End If
                                If purchaseorderLine.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseorderLine.IsManuallyClosed))
                                    SQLstring2 = SQLstring2 & ",IsManuallyClosed"
                                    SQLstring3 = SQLstring3 & ",@IsManuallyClosed"
                                End If
                                If purchaseorderLine.UnbilledQuantity <> "" Then
                                    .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(purchaseorderLine.UnbilledQuantity))
                                    SQLstring2 = SQLstring2 & ",UnbilledQuantity"
                                    SQLstring3 = SQLstring3 & ",@UnbilledQuantity"
                                End If
                                If purchaseorderLine.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseorderLine.InvSiteLocRef_ListID)
                                    SQLstring2 = SQLstring2 & ",InvSiteLocRef_ListID"
                                    SQLstring3 = SQLstring3 & ",@InvSiteLocRef_ListID"
                                End If
                                If purchaseorderLine.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseorderLine.InvSiteLocRef_FullName)
                                    SQLstring2 = SQLstring2 & ",InvSiteLocRef_FullName"
                                    SQLstring3 = SQLstring3 & ",@InvSiteLocRef_FullName"
                                End If
                                'CustomFields
                                If purchaseorderLine.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", purchaseorderLine.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField1"
                                SQLstring3 = SQLstring3 & ",@CustomField1"
                                If purchaseorderLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseorderLine.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField2"
                                SQLstring3 = SQLstring3 & ",@CustomField2"
                                If purchaseorderLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseorderLine.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField3"
                                SQLstring3 = SQLstring3 & ",@CustomField3"
                                If purchaseorderLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseorderLine.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField4"
                                SQLstring3 = SQLstring3 & ",@CustomField4"
                                If purchaseorderLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseorderLine.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField5"
                                SQLstring3 = SQLstring3 & ",@CustomField5"
                                If purchaseorderLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseorderLine.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField6"
                                SQLstring3 = SQLstring3 & ",@CustomField6"
                                If purchaseorderLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseorderLine.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField7"
                                SQLstring3 = SQLstring3 & ",@CustomField7"
                                If purchaseorderLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseorderLine.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField8"
                                SQLstring3 = SQLstring3 & ",@CustomField8"
                                If purchaseorderLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseorderLine.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField9"
                                SQLstring3 = SQLstring3 & ",@CustomField9"
                                If purchaseorderLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseorderLine.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField10"
                                SQLstring3 = SQLstring3 & ",@CustomField10"
                                If purchaseorderLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseorderLine.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField11"
                                SQLstring3 = SQLstring3 & ",@CustomField11"
                                If purchaseorderLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseorderLine.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField12"
                                SQLstring3 = SQLstring3 & ",@CustomField12"
                                If purchaseorderLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseorderLine.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField13"
                                SQLstring3 = SQLstring3 & ",@CustomField13"
                                If purchaseorderLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseorderLine.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField14"
                                SQLstring3 = SQLstring3 & ",@CustomField14"
                                If purchaseorderLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseorderLine.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                SQLstring2 = SQLstring2 & ",CustomField15"
                                SQLstring3 = SQLstring3 & ",@CustomField15"
                                If purchaseorderLine.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseorderLine.PARENT_IDKEY)
                                    SQLstring2 = SQLstring2 & ",PARENT_IDKEY"
                                    SQLstring3 = SQLstring3 & ",@PARENT_IDKEY"
                                End If
                                If purchaseorderLine.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseorderLine.GroupPARENT_IDKEY)
                                    SQLstring2 = SQLstring2 & ",GroupPARENT_IDKEY"
                                    SQLstring3 = SQLstring3 & ",@GroupPARENT_IDKEY"
                                End If
                                ' The same -1 rule applies to lines inside a group.
                                If purchaseorderLine.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", purchaseorderLine.SeqNum.ToString)
                                    SQLstring2 = SQLstring2 & ",SeqNum"
                                    SQLstring3 = SQLstring3 & ",@SeqNum"
                                End If

                                ' The finished text has the same column layout as a direct line,
                                ' custom fields included.
                                SQLstring = SQLstring & SQLstring2 & " ) VALUES ( " & SQLstring3 & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLstring
                            End With

                            ' Each grouped line is sent on its own, so a failure leaves the group
                            ' row and the earlier lines in place.
                            commandSQL.ExecuteNonQuery()
                            ' Each grouped line's command is released once its row is written.
                            commandSQL.Dispose()

                        Next purchaseorderLine

                    Next purchaseorderLineGroup

                    ' Sent once, after all of this order's groups and their lines have been
                    ' written.
                    RaiseEvent ChildTableEvent("")
                Catch ex As Exception
                    ' A failure stops the rest of this order's groups and their lines. Groups and
                    ' lines already written stay, and the pass continues with the next order.
                    glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & purchaseOrder.TxnID & ". " & SQLstring & " " & ex.Message, gMyName, False)
                    NewError(TableNameQB, "Populating Sql server db", ex.Message, "") 'add error into qb table
                End Try
            End If
        Next purchaseOrder

    End Sub

End Class
