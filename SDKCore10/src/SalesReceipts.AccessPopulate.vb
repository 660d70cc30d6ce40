Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Data.OleDb

Partial Public Class SalesReceipts


    ''' <summary>
    ''' Writes a batch of receipts to Access in up to three passes: every header row first, then
    ''' plain lines, then line groups with their own lines. Because all headers go first, the line
    ''' totals used for progress are complete before any line is written. The list must not be
    ''' Nothing, since the For Each sits outside any Try. An empty list writes nothing and raises no
    ''' events. Every command runs on oConnAccess, which must already be open.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' queryString holds only the COUNT lookup. insertString is shared by every statement the
        ' method builds: header, line, group and group line. Each Catch logs it. If a conversion
        ' throws part way, the log shows only the text assembled so far. For example, "UPDATE
        ' salesreceipt Set
        ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,EditSequence=@EditSequence" is
        ' logged when TxnNumber fails to parse on a receipt with all four set.
        Dim queryString As String = ""
        Dim insertString As String = ""
        ' Typed As Object because ExecuteScalar returns Object. The late-bound comparison that
        ' chooses UPDATE or INSERT compiles only while Option Strict is Off for this file.
        Dim NumOfRows As Object = 0


        ' These are running totals of plain lines and groups over the whole batch, not per
        ' receipt.
        Dim tParentRows As Long = 0
        ' If two receipts are written whose group lists hold 2 and 1 groups, this ends at 3,
        ' however many lines sit inside those groups. It and tParentRows are passed as the total
        ' in the two line passes.
        Dim tParentGroupRows As Long = 0

        ' Each receipt has its own Try, so a failure on one does not stop the others.
        For Each dt As SalesReceipt In _salesReceiptList
            ' The Try also wraps the RaiseEvent calls. If a RecordEvent handler throws, the header
            ' row is already written and counted, but the Catch runs. The line and group counts
            ' for this receipt are then never added to tParentRows and tParentGroupRows.
            Try
                ' Checked once per receipt. On cancel the method returns at once: receipts already
                ' written stay, and the line passes do not run at all.
                If gCancel = True Then
                    ' CancelEvent is the last event raised on this path. No RecordEvent follows
                    ' for the receipt being cancelled, and no line pass starts.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Cleared for each receipt, so that if the COUNT lookup fails, the error log shows
                ' an empty statement rather than the previous receipt's SQL.
                insertString = ""

                ' Raised once per receipt with the same text. A batch of 50 receipts with no
                ' cancel sends 50 identical status messages before any line pass starts.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")


                ' The existence lookup runs only when one of these three settings holds. When none
                ' holds, NumOfRows is not reset here, so the branch below follows the last count
                ' taken. It starts at 0, so with no lookup at all every receipt goes to INSERT.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' With a single placeholder there is nothing to misalign here. The joined text
                    ' reads "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = @TxnID".
                    queryString = "SELECT COUNT(*) FROM salesreceipt" & " WHERE TxnID = @TxnID"
                    ' commandAccess is not declared in this method, so every statement here reuses
                    ' one shared reference. This lookup command gets oConnAccess in its
                    ' constructor. The UPDATE and INSERT commands are created bare and attached
                    ' just before they run.
                    commandAccess = New OleDbCommand(queryString, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string so the lookup still has a value
                    ' to bind. Elsewhere the <> "" tests already treat Nothing as empty, since
                    ' Visual Basic string comparison does.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(dt.TxnID, ""))
                    ' COUNT(*) always returns one row, so ExecuteScalar yields the number of
                    ' stored rows with this TxnID, boxed in an Object. That is 0 for a receipt not
                    ' yet stored and 1 for one already stored once.
                    NumOfRows = commandAccess.ExecuteScalar
                End If

                ' NumOfRows is an Object, so this comparison is late bound. Any count above 0
                ' sends the receipt to UPDATE, whether it is 1 or a larger number of duplicate
                ' rows.
                If NumOfRows > 0 Then
                    ' "UPDATE salesreceipt" + " Set " gives "UPDATE salesreceipt Set " with one
                    ' space on each side of Set. The Replace after the last SET clause looks for
                    ' exactly that text followed by a comma, so the two spellings have to change
                    ' together.
                    insertString = "UPDATE salesreceipt" + " Set "
                    ' Each receipt gets a fresh command, so no parameter carries over from the
                    ' lookup or from the previous receipt's statement.
                    commandAccess = New OleDbCommand()
                    ' Access through OleDb binds parameters by position and ignores their names.
                    ' Every AddWithValue below must therefore come in the same order as its
                    ' placeholder is appended to insertString. A block that adds a parameter
                    ' without its clause, or a clause without its parameter, shifts every later
                    ' value into the wrong column.
                    With commandAccess

                        .Parameters.Clear()

                        ' This is the only SET clause written without a leading comma. Every later
                        ' clause starts with one, so this block has to stay first in the list.
                        If dt.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture. Text it
                            ' cannot read throws, and the receipt is then skipped through the
                            ' Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dt.TimeCreated))
                            ' When TimeCreated is empty nothing is written here. The first clause
                            ' that follows then brings a leading comma, which the Replace near the
                            ' end of this With block removes.
                            insertString = insertString & "TimeCreated=@TimeCreated"
                        End If

                        ' Convert.ToDateTime parses with DateTime.Parse rules. Text that carries a
                        ' UTC offset is shifted to the machine's local time, and text holding only
                        ' a time of day is given the current date. What is stored can therefore
                        ' differ from the source text.
                        If dt.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dt.TimeModified))
                            insertString = insertString & ",TimeModified=@TimeModified"
                        End If

                        ' Stored as text with no parse, so any non-empty EditSequence is accepted
                        ' and this block can never send the receipt to the Catch.
                        If dt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dt.EditSequence)
                            insertString = insertString & ",EditSequence=@EditSequence"
                        End If

                        ' Integer.Parse accepts surrounding spaces and a leading sign, so " +42 "
                        ' binds as 42. A group separator, as in "1,000", throws.
                        If dt.TxnNumber <> "" Then
                            ' Integer.Parse throws for values outside the 32-bit range, such as
                            ' "3000000000", and for text with a decimal part, such as "12.0".
                            ' Either one sends the receipt to the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dt.TxnNumber))
                            insertString = insertString & ",TxnNumber=@TxnNumber"
                        End If

                        ' A text column with an Else branch is always in the SET list, so an empty
                        ' value writes NULL and clears what was stored. A column without an Else,
                        ' such as the dates, amounts and flags, is left out when empty and keeps
                        ' its stored value.
                        If dt.CustomerRef_ListID <> "" Then
                            ' CustomerRef_ListID is the first clause that is always added, so the
                            ' SET list is never empty. With the four blocks above all skipped, the
                            ' text reads "UPDATE salesreceipt Set
                            ' ,CustomerRef_ListID=@CustomerRef_ListID" until the Replace drops the
                            ' comma.
                            .Parameters.AddWithValue("@CustomerRef_ListID", dt.CustomerRef_ListID)
                        Else
                            ' The parameter is still added in the Else branch, with DBNull as its
                            ' value. Each of these blocks therefore adds exactly one parameter
                            ' whichever branch runs, matching its one clause appended below.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomerRef_ListID=@CustomerRef_ListID"

                        ' The full name is set or cleared on its own, apart from the ListID above.
                        ' An update that carries a customer ListID but no full name leaves this
                        ' column NULL.
                        If dt.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dt.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomerRef_FullName=@CustomerRef_FullName"

                        ' The class reference is always in the SET list, like the customer
                        ' reference. A receipt with no class clears both stored class columns on
                        ' update.
                        If dt.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dt.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",ClassRef_ListID=@ClassRef_ListID"

                        ' ClassRef_FullName follows the same clear-on-empty form, so its NULL and
                        ' the ListID's NULL are written together when both are empty.
                        If dt.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dt.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",ClassRef_FullName=@ClassRef_FullName"

                        ' An empty template reference clears both stored template columns on
                        ' update. On insert the same empty value leaves the columns out instead.
                        If dt.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", dt.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",TemplateRef_ListID=@TemplateRef_ListID"

                        ' Bound as plain text. No lookup checks that this name matches
                        ' TemplateRef_ListID, so whatever pair the receipt carries is written as
                        ' given.
                        If dt.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", dt.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' Unlike RefNumber just below, an empty TxnDate never clears the stored
                        ' date. Convert.ToDateTime uses the current culture, so the same digits
                        ' can read day-first on one machine and month-first on another.
                        If dt.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dt.TxnDate))
                            insertString = insertString & ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber is bound as text, so a value such as "00123" keeps its leading
                        ' zeros. An empty RefNumber writes NULL here, while the INSERT branch
                        ' leaves the column out.
                        If dt.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dt.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        insertString = insertString & ",RefNumber=@RefNumber"

                        ' All nine bill address blocks, from Addr1 through Note, use the
                        ' clear-on-empty form. An update whose bill address is missing entirely
                        ' sets all nine stored bill columns to NULL.
                        If dt.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", dt.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Addr1=@BillAddress_Addr1"

                        ' Address lines are independent of each other. A bill address given only
                        ' in Addr1 and Addr2 leaves Addr3 to Addr5 NULL after the update, whatever
                        ' they held before.
                        If dt.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", dt.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Addr2=@BillAddress_Addr2"

                        ' Addr3 is written as given. Text is never moved between address lines, so
                        ' a gap in Addr2 stays a NULL gap.
                        If dt.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", dt.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Addr3=@BillAddress_Addr3"

                        ' Clause and parameter are both added whichever branch runs, so this block
                        ' always moves the later parameter positions by one.
                        If dt.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", dt.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Addr4=@BillAddress_Addr4"

                        ' Addr5 is the last free-text line of the bill address. The structured
                        ' parts City to Country follow, each in its own column.
                        If dt.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", dt.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Addr5=@BillAddress_Addr5"

                        ' City, State, PostalCode and Country are bound as plain text with no
                        ' format check. Any non-empty value is written exactly as given.
                        If dt.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", dt.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_City=@BillAddress_City"

                        ' Bound as text with no check against a list of known values, so an
                        ' abbreviation and a full name are both stored as given.
                        If dt.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", dt.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_State=@BillAddress_State"

                        ' Bound as text rather than parsed as a number, so a postal code with a
                        ' leading zero keeps it.
                        If dt.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", dt.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        ' An empty country clears the stored one on update, the same as every
                        ' other bill address part.
                        If dt.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", dt.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Country=@BillAddress_Country"

                        ' The note is the last bill address block. The ship address blocks follow
                        ' in the same order, Addr1 through Note.
                        If dt.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", dt.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        insertString = insertString & ",BillAddress_Note=@BillAddress_Note"

                        ' The ship address mirrors the bill address with nine clear-on-empty
                        ' blocks. An update with no ship address sets all nine stored ship columns
                        ' to NULL. The bill values are never copied into them.
                        If dt.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", dt.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        ' Each ship line is set or cleared on its own, just like the bill lines.
                        If dt.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", dt.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        ' Written as text, so an address line that looks numeric is still stored
                        ' exactly as given, spacing included.
                        If dt.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", dt.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        ' Addr4 gets its own parameter in both branches, keeping the count equal
                        ' to the number of SET clauses.
                        If dt.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", dt.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        ' As with the bill address, Addr5 is the last free-text line before the
                        ' structured parts.
                        If dt.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", dt.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        ' City is plain text and is cleared on update when empty.
                        If dt.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", dt.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_City=@ShipAddress_City"

                        ' State is bound as text with no check against a list.
                        If dt.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", dt.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_State=@ShipAddress_State"

                        ' A ship postal code with a leading zero keeps it, because no numeric
                        ' conversion is done.
                        If dt.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", dt.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        ' An empty ship country clears the stored value on update.
                        If dt.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", dt.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Country=@ShipAddress_Country"

                        ' The ship note closes the address blocks. IsPending, the first flag,
                        ' follows and has no Else.
                        If dt.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", dt.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipAddress_Note=@ShipAddress_Note"

                        If dt.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false", in any letter case
                            ' and with surrounding spaces. "1" or "yes" throws a FormatException.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dt.IsPending))
                            insertString = insertString & ",IsPending=@IsPending"
                        End If

                        ' CheckNumber is text, not parsed, so a value such as "1001A" is accepted.
                        ' An empty check number clears the stored one on update.
                        If dt.CheckNumber <> "" Then
                            .Parameters.AddWithValue("@CheckNumber", dt.CheckNumber)
                        Else
                            .Parameters.AddWithValue("@CheckNumber", Convert.DBNull)
                        End If
                        insertString = insertString & ",CheckNumber=@CheckNumber"

                        ' The payment method reference clears on empty, like the customer
                        ' reference. A receipt with no payment method sets both columns to NULL.
                        If dt.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dt.PaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"

                        ' The full name is written apart from the ListID, so an update can store
                        ' one of the pair as NULL and the other with a value.
                        If dt.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dt.PaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"

                        ' A DueDate that cannot be parsed throws before ExecuteNonQuery. No UPDATE
                        ' runs, so none of this receipt's columns change, not even those already
                        ' placed in the SET list.
                        If dt.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dt.DueDate))
                            insertString = insertString & ",DueDate=@DueDate"
                        End If

                        ' The sales rep reference clears on empty, so a receipt without a rep
                        ' removes a rep stored earlier.
                        If dt.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", dt.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        ' Bound as text as given. Nothing checks it against SalesRepRef_ListID.
                        If dt.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", dt.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",SalesRepRef_FullName=@SalesRepRef_FullName"

                        ' ShipDate is parsed with the same culture rules as TxnDate. Text the
                        ' parser cannot read sends the receipt to the Catch.
                        If dt.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(dt.ShipDate))
                            insertString = insertString & ",ShipDate=@ShipDate"
                        End If

                        ' An empty ship method clears both stored ship method columns on update.
                        If dt.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", dt.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"

                        ' Written as given, in its own clause, independent of the ListID.
                        If dt.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", dt.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"

                        ' FOB is free text and clears on empty like the address parts.
                        If dt.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", dt.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        insertString = insertString & ",FOB=@FOB"

                        If dt.Subtotal <> "" Then
                            ' Convert.ToDecimal reads the text with the current culture. Under a
                            ' culture that uses "," as decimal mark and "." as group mark, "12.50"
                            ' becomes 1250. Text it cannot read throws and sends the receipt to
                            ' the Catch.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(dt.Subtotal))
                            insertString = insertString & ",Subtotal=@Subtotal"
                        End If

                        ' The item sales tax reference clears on empty, so an update with no tax
                        ' item removes the stored reference.
                        If dt.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", dt.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        ' The full name is bound separately from the ListID, so each is cleared or
                        ' set on its own.
                        If dt.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", dt.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        ' The percentage is stored as the number given and is not rescaled. "7.5"
                        ' binds as 7.5, not 0.075.
                        If dt.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(dt.SalesTaxPercentage))
                            insertString = insertString & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal uses the same Convert.ToDecimal rules as Subtotal,
                        ' including the current-culture decimal mark.
                        If dt.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(dt.SalesTaxTotal))
                            insertString = insertString & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' Stored as given. The code never checks it against Subtotal and
                        ' SalesTaxTotal, so a Subtotal of 100 and a SalesTaxTotal of 7.5 with a
                        ' TotalAmount of 110 are all written unchanged.
                        If dt.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dt.TotalAmount))
                            insertString = insertString & ",TotalAmount=@TotalAmount"
                        End If

                        ' From here through the CCTRI_ fields, and for ExternalGUID and UserData,
                        ' no block has an Else branch. An empty value leaves the stored column
                        ' unchanged rather than clearing it.
                        If dt.CurrencyRef_ListID <> "" Then
                            ' A currency reference is written only when present. An update from a
                            ' receipt without one leaves any stored currency in place.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dt.CurrencyRef_ListID)
                            insertString = insertString & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        ' Bound apart from CurrencyRef_ListID, so an update can change one of the
                        ' pair and keep the other.
                        If dt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dt.CurrencyRef_FullName)
                            insertString = insertString & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' Convert.ToDecimal rejects exponent notation, so "1E3" throws. "1,000.5"
                        ' reads as 1000.5 under a culture that uses "," as its group mark.
                        If dt.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dt.ExchangeRate))
                            insertString = insertString & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' Like TotalAmount, this is stored as given, with no check that it equals
                        ' TotalAmount times ExchangeRate.
                        If dt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dt.TotalAmountInHomeCurrency))
                            insertString = insertString & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' Memo is a reserved word in Access SQL, so the column name is bracketed.
                        ' The placeholder name does not have to match the column, because binding
                        ' is by position.
                        If dt.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dt.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' The [Memo] clause is appended outside the If, so an empty memo binds
                        ' DBNull and clears the stored memo. The INSERT branch leaves an empty
                        ' memo out.
                        insertString = insertString & ",[Memo]=@FooMemo"

                        ' The customer message reference clears on empty, so it can become NULL
                        ' while the currency columns just above are kept.
                        If dt.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", dt.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        ' Bound as its own clause and parameter, independent of
                        ' CustomerMsgRef_ListID.
                        If dt.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", dt.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        ' Only "true" or "false" in any letter case are accepted. Any other text
                        ' throws, and no UPDATE runs for the receipt.
                        If dt.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dt.IsToBePrinted))
                            insertString = insertString & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        ' IsToBeEmailed is parsed and kept the same way as IsToBePrinted, each
                        ' independent of the other.
                        If dt.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(dt.IsToBeEmailed))
                            insertString = insertString & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        ' IsTaxIncluded does not change how Subtotal or TotalAmount are stored
                        ' here. Each amount is written exactly as given.
                        If dt.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(dt.IsTaxIncluded))
                            insertString = insertString & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The ListID and full name are set independently. An update that carries
                        ' only the full name changes that column and keeps the stored ListID as it
                        ' was.
                        If dt.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", dt.CustSalesTaxCodeRef_ListID)
                            insertString = insertString & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        ' Bound as text only when present, in the same place in both the SET list
                        ' and the parameter list.
                        If dt.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", dt.CustSalesTaxCodeRef_FullName)
                            insertString = insertString & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' The deposit account reference is written only when present, so an empty
                        ' one keeps the stored account.
                        If dt.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dt.DepositToAccountRef_ListID)
                            insertString = insertString & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If

                        ' Same rule as the ListID above: only a non-empty full name reaches the
                        ' SET list.
                        If dt.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dt.DepositToAccountRef_FullName)
                            insertString = insertString & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If

                        ' The card number is stored as the given text, with no format check or
                        ' change in this method.
                        If dt.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dt.CCTII_CreditCardNumber)
                            insertString = insertString & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If

                        ' Integer.Parse turns "07" into 7. There is no range check, so a month of
                        ' 13 is bound as given.
                        If dt.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dt.CCTII_ExpirationMonth))
                            insertString = insertString & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If

                        ' The year is bound as the number given. "25" stays 25 and is not expanded
                        ' to four digits.
                        If dt.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dt.CCTII_ExpirationYear))
                            insertString = insertString & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If

                        ' The name on the card is free text, written as given.
                        If dt.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dt.CCTII_NameOnCard)
                            insertString = insertString & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If

                        ' Written only when present, so an empty value keeps the stored card
                        ' address.
                        If dt.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dt.CCTII_CreditCardAddress)
                            insertString = insertString & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If

                        ' Bound as text, so leading zeros survive.
                        If dt.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dt.CCTII_CreditCardPostalCode)
                            insertString = insertString & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If

                        ' The code is text and is not parsed.
                        If dt.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dt.CCTII_CommercialCardCode)
                            insertString = insertString & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If

                        ' Stored as the given text, with no check against a list of modes.
                        If dt.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dt.CCTII_TransactionMode)
                            insertString = insertString & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If

                        ' Stored as the given text. An empty value keeps what is stored.
                        If dt.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dt.CCTII_CreditCardTxnType)
                            insertString = insertString & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If

                        ' ResultCode is parsed as an Integer, so a negative code such as "-1" is
                        ' accepted. Hex text such as "0x10" throws.
                        If dt.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dt.CCTRI_ResultCode))
                            insertString = insertString & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If

                        ' The result message is free text and is written as given when present.
                        If dt.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dt.CCTRI_ResultMessage)
                            insertString = insertString & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If

                        ' The transaction ID is kept as text, so a numeric-looking ID keeps any
                        ' leading zeros.
                        If dt.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dt.CCTRI_CreditCardTransID)
                            insertString = insertString & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If

                        ' Bound as text only when present.
                        If dt.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dt.CCTRI_MerchantAccountNumber)
                            insertString = insertString & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If

                        ' The authorization code is stored as given, with no format check.
                        If dt.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dt.CCTRI_AuthorizationCode)
                            insertString = insertString & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If

                        ' Stored as the given text when present.
                        If dt.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dt.CCTRI_AVSStreet)
                            insertString = insertString & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If

                        ' Written only when present, like the other CCTRI_ text columns.
                        If dt.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dt.CCTRI_AVSZip)
                            insertString = insertString & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If

                        ' Stored as text, with no mapping of its values.
                        If dt.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dt.CCTRI_CardSecurityCodeMatch)
                            insertString = insertString & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If

                        ' Bound as text, not parsed, so any non-empty value is accepted.
                        If dt.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dt.CCTRI_ReconBatchID)
                            insertString = insertString & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If

                        ' Parsed as an Integer, with the same whitespace and sign rules as
                        ' TxnNumber.
                        If dt.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dt.CCTRI_PaymentGroupingCode))
                            insertString = insertString & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If

                        ' Stored as the given text when present.
                        If dt.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dt.CCTRI_PaymentStatus)
                            insertString = insertString & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If

                        ' Parsed with the same Convert.ToDateTime rules as TimeCreated. Text
                        ' carrying an offset is shifted to local time.
                        If dt.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dt.CCTRI_TxnAuthorizationTime))
                            insertString = insertString & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If

                        ' A stamp above 2147483647, the largest Integer, throws an
                        ' OverflowException, and the receipt goes to the Catch with nothing
                        ' updated.
                        If dt.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dt.CCTRI_TxnAuthorizationStamp))
                            insertString = insertString & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If

                        ' The last CCTRI_ column. It is written only when present.
                        If dt.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dt.CCTRI_ClientTransID)
                            insertString = insertString & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If

                        ' Other is the one block in this run with an Else, so an empty Other
                        ' clears the stored value on update.
                        If dt.Other <> "" Then
                            .Parameters.AddWithValue("@Other", dt.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        insertString = insertString & ",Other=@Other"

                        ' ExternalGUID is bound as text and never parsed as a Guid, so any
                        ' non-empty text is accepted.
                        If dt.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dt.ExternalGUID)
                            insertString = insertString & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' Custom fields 1 through 15 all clear on empty. An update whose receipt
                        ' carries no custom data sets all fifteen stored columns to NULL.
                        If dt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dt.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField1=@CustomField1"

                        ' The custom fields are independent. Filling CustomField1 and CustomField3
                        ' leaves CustomField2 NULL after the update.
                        If dt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dt.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField2=@CustomField2"

                        ' Clause and parameter are both added whichever branch runs, like every
                        ' custom field block.
                        If dt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dt.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField3=@CustomField3"

                        ' Bound as plain text, with no conversion.
                        If dt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dt.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField4=@CustomField4"

                        ' An empty value writes NULL, even where the stored row held text.
                        If dt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dt.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField5=@CustomField5"

                        ' CustomField6 follows the same clear-on-empty rule.
                        If dt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dt.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField6=@CustomField6"

                        ' Written as given when non-empty.
                        If dt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dt.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField7=@CustomField7"

                        ' One clause and one parameter each time, keeping the positions aligned.
                        If dt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dt.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField8=@CustomField8"

                        ' An empty value clears the stored column.
                        If dt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dt.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField9=@CustomField9"

                        ' Bound as text, no parse.
                        If dt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dt.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField10=@CustomField10"

                        ' Same form as the other custom fields.
                        If dt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dt.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField11=@CustomField11"

                        ' An empty value writes NULL on update.
                        If dt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dt.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField12=@CustomField12"

                        ' Clause and parameter are added together whichever branch runs.
                        If dt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dt.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField13=@CustomField13"

                        ' Bound as given when non-empty.
                        If dt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dt.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField14=@CustomField14"

                        ' CustomField15 is the last always-present clause. Only the optional
                        ' UserData can follow it before the WHERE.
                        If dt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dt.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        insertString = insertString & ",CustomField15=@CustomField15"

                        ' In this method gSupportUserDataField only decides whether the lookup
                        ' above runs. UserData is written whenever it has a value, on both UPDATE
                        ' and INSERT.
                        If dt.UserData <> "" Then
                            ' Its parameter comes after all fifteen custom fields and before
                            ' @TxnID, matching where its clause sits in the text.
                            .Parameters.AddWithValue("@UserData", dt.UserData)
                            insertString = insertString & ",UserData=@UserData"
                        End If

                        ' When TimeCreated is empty the text reads "UPDATE salesreceipt Set
                        ' ,TimeModified=@TimeModified,..." and this Replace turns it into "UPDATE
                        ' salesreceipt Set TimeModified=@TimeModified,...". When TimeCreated is
                        ' present the search text does not occur, and nothing changes.
                        insertString = insertString.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        ' The key is bound last because its placeholder sits after every SET
                        ' clause. Moving this block up would bind the TxnID value to a SET column
                        ' instead.
                        If dt.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", dt.TxnID)
                            ' A full statement reads "UPDATE salesreceipt Set
                            ' TimeCreated=@TimeCreated,...,[Memo]=@FooMemo,...,CustomField15=@CustomField15
                            ' WHERE TxnID=@TxnID".
                            insertString = insertString & " WHERE TxnID=@TxnID"
                        End If

                        ' The command was created without a connection, so it is attached here
                        ' before it runs.
                        .Connection = oConnAccess
                        ' CommandType.Text runs CommandText as the SQL it holds.
                        .CommandType = CommandType.Text
                        .CommandText = insertString
                    End With

                    ' The affected-row count that ExecuteNonQuery returns is not read. The receipt
                    ' counts as one update whether the WHERE matched one row or several rows
                    ' sharing the TxnID.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the statement returns, so a receipt that throws counts as
                    ' neither updated nor added.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' Declared inside the Else, so both lists start empty for every new receipt.
                    Dim fieldList As String = ""
                    Dim valueList As String = ""
                    ' The opening text and the closing " ) VALUES ( " ... " )" are joined around
                    ' the two lists only after every block has run.
                    insertString = "INSERT INTO salesreceipt" + " ( "
                    ' Created without a connection. oConnAccess is attached just before the
                    ' statement runs, as in the UPDATE branch.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma in both lists, so
                        ' it has to stay first. fieldList, valueList and the parameters are all
                        ' appended in the same order, and they must stay that way because binding
                        ' is by position.
                        If dt.TxnID <> "" Then
                            ' An empty TxnID is left out of the INSERT entirely, so the first
                            ' column appended would begin with a comma.
                            .Parameters.AddWithValue("@TxnID", dt.TxnID)
                            fieldList = fieldList & "TxnID"
                            valueList = valueList & "@TxnID"
                        End If

                        ' The conversion runs before the column is appended. A date that fails to
                        ' parse throws while the lists are half built, and the Catch discards them
                        ' without inserting anything.
                        If dt.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(dt.TimeCreated))
                            fieldList = fieldList & ",TimeCreated"
                            valueList = valueList & ",@TimeCreated"
                        End If

                        ' An empty TimeModified is simply left out. On insert no stored value
                        ' exists to keep.
                        If dt.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(dt.TimeModified))
                            fieldList = fieldList & ",TimeModified"
                            valueList = valueList & ",@TimeModified"
                        End If

                        ' Stored as the given text when present.
                        If dt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", dt.EditSequence)
                            fieldList = fieldList & ",EditSequence"
                            valueList = valueList & ",@EditSequence"
                        End If

                        ' Same Integer.Parse rules as the UPDATE branch: spaces and a sign are
                        ' allowed, group separators and decimals throw.
                        If dt.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(dt.TxnNumber))
                            fieldList = fieldList & ",TxnNumber"
                            valueList = valueList & ",@TxnNumber"
                        End If

                        ' An empty reference is left out rather than bound as DBNull, so the new
                        ' row gets the column's table default. The UPDATE branch writes NULL for
                        ' the same empty value.
                        If dt.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", dt.CustomerRef_ListID)
                            fieldList = fieldList & ",CustomerRef_ListID"
                            valueList = valueList & ",@CustomerRef_ListID"
                        End If

                        ' Each reference column is added only when it has text, so the column and
                        ' placeholder counts always rise together.
                        If dt.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", dt.CustomerRef_FullName)
                            fieldList = fieldList & ",CustomerRef_FullName"
                            valueList = valueList & ",@CustomerRef_FullName"
                        End If

                        ' The class reference is left out when empty, unlike on update where it is
                        ' always present.
                        If dt.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", dt.ClassRef_ListID)
                            fieldList = fieldList & ",ClassRef_ListID"
                            valueList = valueList & ",@ClassRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", dt.ClassRef_FullName)
                            fieldList = fieldList & ",ClassRef_FullName"
                            valueList = valueList & ",@ClassRef_FullName"
                        End If

                        ' The template reference is left out when empty.
                        If dt.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", dt.TemplateRef_ListID)
                            fieldList = fieldList & ",TemplateRef_ListID"
                            valueList = valueList & ",@TemplateRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", dt.TemplateRef_FullName)
                            fieldList = fieldList & ",TemplateRef_FullName"
                            valueList = valueList & ",@TemplateRef_FullName"
                        End If

                        ' TxnDate is parsed with the current culture, as on update.
                        If dt.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(dt.TxnDate))
                            fieldList = fieldList & ",TxnDate"
                            valueList = valueList & ",@TxnDate"
                        End If

                        ' An empty RefNumber is left out on insert, while the UPDATE branch writes
                        ' NULL for it.
                        If dt.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", dt.RefNumber)
                            fieldList = fieldList & ",RefNumber"
                            valueList = valueList & ",@RefNumber"
                        End If

                        ' On insert every address line is left out when empty, so a new row never
                        ' has an address column named in the statement with a NULL value.
                        If dt.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", dt.BillAddress_Addr1)
                            fieldList = fieldList & ",BillAddress_Addr1"
                            valueList = valueList & ",@BillAddress_Addr1"
                        End If

                        ' Added as one more comma-led pair.
                        If dt.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", dt.BillAddress_Addr2)
                            fieldList = fieldList & ",BillAddress_Addr2"
                            valueList = valueList & ",@BillAddress_Addr2"
                        End If

                        ' Bound as given when present.
                        If dt.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", dt.BillAddress_Addr3)
                            fieldList = fieldList & ",BillAddress_Addr3"
                            valueList = valueList & ",@BillAddress_Addr3"
                        End If

                        ' Left out when empty.
                        If dt.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", dt.BillAddress_Addr4)
                            fieldList = fieldList & ",BillAddress_Addr4"
                            valueList = valueList & ",@BillAddress_Addr4"
                        End If

                        ' Last bill free-text line on insert.
                        If dt.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", dt.BillAddress_Addr5)
                            fieldList = fieldList & ",BillAddress_Addr5"
                            valueList = valueList & ",@BillAddress_Addr5"
                        End If

                        ' City is plain text with no format check.
                        If dt.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", dt.BillAddress_City)
                            fieldList = fieldList & ",BillAddress_City"
                            valueList = valueList & ",@BillAddress_City"
                        End If

                        ' Bound as given.
                        If dt.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", dt.BillAddress_State)
                            fieldList = fieldList & ",BillAddress_State"
                            valueList = valueList & ",@BillAddress_State"
                        End If

                        ' Text keeps any leading zero.
                        If dt.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", dt.BillAddress_PostalCode)
                            fieldList = fieldList & ",BillAddress_PostalCode"
                            valueList = valueList & ",@BillAddress_PostalCode"
                        End If

                        ' Left out when empty.
                        If dt.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", dt.BillAddress_Country)
                            fieldList = fieldList & ",BillAddress_Country"
                            valueList = valueList & ",@BillAddress_Country"
                        End If

                        ' The last bill address column.
                        If dt.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", dt.BillAddress_Note)
                            fieldList = fieldList & ",BillAddress_Note"
                            valueList = valueList & ",@BillAddress_Note"
                        End If

                        ' Ship address columns on insert follow the same omit-when-empty rule as
                        ' the bill address.
                        If dt.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", dt.ShipAddress_Addr1)
                            fieldList = fieldList & ",ShipAddress_Addr1"
                            valueList = valueList & ",@ShipAddress_Addr1"
                        End If

                        ' Each line is added on its own.
                        If dt.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", dt.ShipAddress_Addr2)
                            fieldList = fieldList & ",ShipAddress_Addr2"
                            valueList = valueList & ",@ShipAddress_Addr2"
                        End If

                        ' Bound as given when present.
                        If dt.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", dt.ShipAddress_Addr3)
                            fieldList = fieldList & ",ShipAddress_Addr3"
                            valueList = valueList & ",@ShipAddress_Addr3"
                        End If

                        ' Left out when empty.
                        If dt.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", dt.ShipAddress_Addr4)
                            fieldList = fieldList & ",ShipAddress_Addr4"
                            valueList = valueList & ",@ShipAddress_Addr4"
                        End If

                        ' Last ship free-text line.
                        If dt.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", dt.ShipAddress_Addr5)
                            fieldList = fieldList & ",ShipAddress_Addr5"
                            valueList = valueList & ",@ShipAddress_Addr5"
                        End If

                        ' Plain text city.
                        If dt.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", dt.ShipAddress_City)
                            fieldList = fieldList & ",ShipAddress_City"
                            valueList = valueList & ",@ShipAddress_City"
                        End If

                        ' Bound as given.
                        If dt.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", dt.ShipAddress_State)
                            fieldList = fieldList & ",ShipAddress_State"
                            valueList = valueList & ",@ShipAddress_State"
                        End If

                        ' Text keeps a leading zero.
                        If dt.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", dt.ShipAddress_PostalCode)
                            fieldList = fieldList & ",ShipAddress_PostalCode"
                            valueList = valueList & ",@ShipAddress_PostalCode"
                        End If

                        ' Left out when empty.
                        If dt.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", dt.ShipAddress_Country)
                            fieldList = fieldList & ",ShipAddress_Country"
                            valueList = valueList & ",@ShipAddress_Country"
                        End If

                        ' The last ship address column.
                        If dt.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", dt.ShipAddress_Note)
                            fieldList = fieldList & ",ShipAddress_Note"
                            valueList = valueList & ",@ShipAddress_Note"
                        End If

                        ' Same Convert.ToBoolean rule as on update. Only "true" or "false" in any
                        ' case.
                        If dt.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(dt.IsPending))
                            fieldList = fieldList & ",IsPending"
                            valueList = valueList & ",@IsPending"
                        End If

                        ' CheckNumber is text, and an empty one is left out.
                        If dt.CheckNumber <> "" Then
                            .Parameters.AddWithValue("@CheckNumber", dt.CheckNumber)
                            fieldList = fieldList & ",CheckNumber"
                            valueList = valueList & ",@CheckNumber"
                        End If

                        ' Left out when empty.
                        If dt.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", dt.PaymentMethodRef_ListID)
                            fieldList = fieldList & ",PaymentMethodRef_ListID"
                            valueList = valueList & ",@PaymentMethodRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", dt.PaymentMethodRef_FullName)
                            fieldList = fieldList & ",PaymentMethodRef_FullName"
                            valueList = valueList & ",@PaymentMethodRef_FullName"
                        End If

                        ' A DueDate that fails to parse throws before ExecuteNonQuery, so no row
                        ' is inserted for the receipt.
                        If dt.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(dt.DueDate))
                            fieldList = fieldList & ",DueDate"
                            valueList = valueList & ",@DueDate"
                        End If

                        ' Left out when empty.
                        If dt.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", dt.SalesRepRef_ListID)
                            fieldList = fieldList & ",SalesRepRef_ListID"
                            valueList = valueList & ",@SalesRepRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", dt.SalesRepRef_FullName)
                            fieldList = fieldList & ",SalesRepRef_FullName"
                            valueList = valueList & ",@SalesRepRef_FullName"
                        End If

                        ' Same parse rules as TxnDate.
                        If dt.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(dt.ShipDate))
                            fieldList = fieldList & ",ShipDate"
                            valueList = valueList & ",@ShipDate"
                        End If

                        ' Left out when empty.
                        If dt.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", dt.ShipMethodRef_ListID)
                            fieldList = fieldList & ",ShipMethodRef_ListID"
                            valueList = valueList & ",@ShipMethodRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", dt.ShipMethodRef_FullName)
                            fieldList = fieldList & ",ShipMethodRef_FullName"
                            valueList = valueList & ",@ShipMethodRef_FullName"
                        End If

                        ' Free text, left out when empty.
                        If dt.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", dt.FOB)
                            fieldList = fieldList & ",FOB"
                            valueList = valueList & ",@FOB"
                        End If

                        ' Convert.ToDecimal accepts a group mark and a sign, as in "-1,250.00"
                        ' under a culture that uses "," for groups. A currency symbol, as in "$5",
                        ' throws.
                        If dt.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(dt.Subtotal))
                            fieldList = fieldList & ",Subtotal"
                            valueList = valueList & ",@Subtotal"
                        End If

                        ' Left out when empty.
                        If dt.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", dt.ItemSalesTaxRef_ListID)
                            fieldList = fieldList & ",ItemSalesTaxRef_ListID"
                            valueList = valueList & ",@ItemSalesTaxRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", dt.ItemSalesTaxRef_FullName)
                            fieldList = fieldList & ",ItemSalesTaxRef_FullName"
                            valueList = valueList & ",@ItemSalesTaxRef_FullName"
                        End If

                        ' Stored as the number given, not rescaled.
                        If dt.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(dt.SalesTaxPercentage))
                            fieldList = fieldList & ",SalesTaxPercentage"
                            valueList = valueList & ",@SalesTaxPercentage"
                        End If

                        ' Same decimal rules as Subtotal.
                        If dt.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(dt.SalesTaxTotal))
                            fieldList = fieldList & ",SalesTaxTotal"
                            valueList = valueList & ",@SalesTaxTotal"
                        End If

                        ' Written as given, with no check against Subtotal plus SalesTaxTotal.
                        If dt.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dt.TotalAmount))
                            fieldList = fieldList & ",TotalAmount"
                            valueList = valueList & ",@TotalAmount"
                        End If

                        ' Left out when empty.
                        If dt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", dt.CurrencyRef_ListID)
                            fieldList = fieldList & ",CurrencyRef_ListID"
                            valueList = valueList & ",@CurrencyRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", dt.CurrencyRef_FullName)
                            fieldList = fieldList & ",CurrencyRef_FullName"
                            valueList = valueList & ",@CurrencyRef_FullName"
                        End If

                        ' Exponent notation throws here as on update.
                        If dt.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(dt.ExchangeRate))
                            fieldList = fieldList & ",ExchangeRate"
                            valueList = valueList & ",@ExchangeRate"
                        End If

                        ' Stored as given, not computed from TotalAmount and ExchangeRate.
                        If dt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(dt.TotalAmountInHomeCurrency))
                            fieldList = fieldList & ",TotalAmountInHomeCurrency"
                            valueList = valueList & ",@TotalAmountInHomeCurrency"
                        End If

                        ' On insert an empty memo is left out, while the UPDATE branch writes NULL
                        ' for it.
                        If dt.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", dt.Memo)
                            fieldList = fieldList & ",[Memo]"
                            valueList = valueList & ",@FooMemo"
                        End If

                        ' Left out when empty.
                        If dt.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", dt.CustomerMsgRef_ListID)
                            fieldList = fieldList & ",CustomerMsgRef_ListID"
                            valueList = valueList & ",@CustomerMsgRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", dt.CustomerMsgRef_FullName)
                            fieldList = fieldList & ",CustomerMsgRef_FullName"
                            valueList = valueList & ",@CustomerMsgRef_FullName"
                        End If

                        ' Only "true" or "false" in any case are accepted.
                        If dt.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(dt.IsToBePrinted))
                            fieldList = fieldList & ",IsToBePrinted"
                            valueList = valueList & ",@IsToBePrinted"
                        End If

                        ' Same parse as IsToBePrinted.
                        If dt.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(dt.IsToBeEmailed))
                            fieldList = fieldList & ",IsToBeEmailed"
                            valueList = valueList & ",@IsToBeEmailed"
                        End If

                        ' Same parse, independent of the amounts.
                        If dt.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(dt.IsTaxIncluded))
                            fieldList = fieldList & ",IsTaxIncluded"
                            valueList = valueList & ",@IsTaxIncluded"
                        End If

                        ' Left out when empty.
                        If dt.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", dt.CustSalesTaxCodeRef_ListID)
                            fieldList = fieldList & ",CustSalesTaxCodeRef_ListID"
                            valueList = valueList & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", dt.CustSalesTaxCodeRef_FullName)
                            fieldList = fieldList & ",CustSalesTaxCodeRef_FullName"
                            valueList = valueList & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Left out when empty.
                        If dt.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", dt.DepositToAccountRef_ListID)
                            fieldList = fieldList & ",DepositToAccountRef_ListID"
                            valueList = valueList & ",@DepositToAccountRef_ListID"
                        End If

                        ' Bound as given when present.
                        If dt.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", dt.DepositToAccountRef_FullName)
                            fieldList = fieldList & ",DepositToAccountRef_FullName"
                            valueList = valueList & ",@DepositToAccountRef_FullName"
                        End If

                        ' Stored as the given text, with no format check in this method.
                        If dt.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", dt.CCTII_CreditCardNumber)
                            fieldList = fieldList & ",CCTII_CreditCardNumber"
                            valueList = valueList & ",@CCTII_CreditCardNumber"
                        End If

                        ' "07" parses to 7. There is no range check.
                        If dt.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(dt.CCTII_ExpirationMonth))
                            fieldList = fieldList & ",CCTII_ExpirationMonth"
                            valueList = valueList & ",@CCTII_ExpirationMonth"
                        End If

                        ' Bound as the number given.
                        If dt.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(dt.CCTII_ExpirationYear))
                            fieldList = fieldList & ",CCTII_ExpirationYear"
                            valueList = valueList & ",@CCTII_ExpirationYear"
                        End If

                        ' Free text, left out when empty.
                        If dt.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", dt.CCTII_NameOnCard)
                            fieldList = fieldList & ",CCTII_NameOnCard"
                            valueList = valueList & ",@CCTII_NameOnCard"
                        End If

                        ' Bound as given when present.
                        If dt.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", dt.CCTII_CreditCardAddress)
                            fieldList = fieldList & ",CCTII_CreditCardAddress"
                            valueList = valueList & ",@CCTII_CreditCardAddress"
                        End If

                        ' Text keeps a leading zero.
                        If dt.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", dt.CCTII_CreditCardPostalCode)
                            fieldList = fieldList & ",CCTII_CreditCardPostalCode"
                            valueList = valueList & ",@CCTII_CreditCardPostalCode"
                        End If

                        ' Not parsed.
                        If dt.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", dt.CCTII_CommercialCardCode)
                            fieldList = fieldList & ",CCTII_CommercialCardCode"
                            valueList = valueList & ",@CCTII_CommercialCardCode"
                        End If

                        ' Stored as given.
                        If dt.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", dt.CCTII_TransactionMode)
                            fieldList = fieldList & ",CCTII_TransactionMode"
                            valueList = valueList & ",@CCTII_TransactionMode"
                        End If

                        ' Stored as given.
                        If dt.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", dt.CCTII_CreditCardTxnType)
                            fieldList = fieldList & ",CCTII_CreditCardTxnType"
                            valueList = valueList & ",@CCTII_CreditCardTxnType"
                        End If

                        ' Parsed as an Integer. A negative value is accepted.
                        If dt.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(dt.CCTRI_ResultCode))
                            fieldList = fieldList & ",CCTRI_ResultCode"
                            valueList = valueList & ",@CCTRI_ResultCode"
                        End If

                        ' Free text.
                        If dt.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", dt.CCTRI_ResultMessage)
                            fieldList = fieldList & ",CCTRI_ResultMessage"
                            valueList = valueList & ",@CCTRI_ResultMessage"
                        End If

                        ' Kept as text.
                        If dt.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", dt.CCTRI_CreditCardTransID)
                            fieldList = fieldList & ",CCTRI_CreditCardTransID"
                            valueList = valueList & ",@CCTRI_CreditCardTransID"
                        End If

                        ' Bound as given when present.
                        If dt.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", dt.CCTRI_MerchantAccountNumber)
                            fieldList = fieldList & ",CCTRI_MerchantAccountNumber"
                            valueList = valueList & ",@CCTRI_MerchantAccountNumber"
                        End If

                        ' Stored as given.
                        If dt.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", dt.CCTRI_AuthorizationCode)
                            fieldList = fieldList & ",CCTRI_AuthorizationCode"
                            valueList = valueList & ",@CCTRI_AuthorizationCode"
                        End If

                        ' Stored as given.
                        If dt.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", dt.CCTRI_AVSStreet)
                            fieldList = fieldList & ",CCTRI_AVSStreet"
                            valueList = valueList & ",@CCTRI_AVSStreet"
                        End If

                        ' Stored as given.
                        If dt.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", dt.CCTRI_AVSZip)
                            fieldList = fieldList & ",CCTRI_AVSZip"
                            valueList = valueList & ",@CCTRI_AVSZip"
                        End If

                        ' Stored as given.
                        If dt.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", dt.CCTRI_CardSecurityCodeMatch)
                            fieldList = fieldList & ",CCTRI_CardSecurityCodeMatch"
                            valueList = valueList & ",@CCTRI_CardSecurityCodeMatch"
                        End If

                        ' Not parsed.
                        If dt.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", dt.CCTRI_ReconBatchID)
                            fieldList = fieldList & ",CCTRI_ReconBatchID"
                            valueList = valueList & ",@CCTRI_ReconBatchID"
                        End If

                        ' Parsed as an Integer.
                        If dt.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(dt.CCTRI_PaymentGroupingCode))
                            fieldList = fieldList & ",CCTRI_PaymentGroupingCode"
                            valueList = valueList & ",@CCTRI_PaymentGroupingCode"
                        End If

                        ' Stored as given.
                        If dt.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", dt.CCTRI_PaymentStatus)
                            fieldList = fieldList & ",CCTRI_PaymentStatus"
                            valueList = valueList & ",@CCTRI_PaymentStatus"
                        End If

                        ' Same Convert.ToDateTime rules as TimeCreated.
                        If dt.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(dt.CCTRI_TxnAuthorizationTime))
                            fieldList = fieldList & ",CCTRI_TxnAuthorizationTime"
                            valueList = valueList & ",@CCTRI_TxnAuthorizationTime"
                        End If

                        ' A value above 2147483647 throws an OverflowException, and no row is
                        ' inserted.
                        If dt.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(dt.CCTRI_TxnAuthorizationStamp))
                            fieldList = fieldList & ",CCTRI_TxnAuthorizationStamp"
                            valueList = valueList & ",@CCTRI_TxnAuthorizationStamp"
                        End If

                        ' The last CCTRI_ column.
                        If dt.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", dt.CCTRI_ClientTransID)
                            fieldList = fieldList & ",CCTRI_ClientTransID"
                            valueList = valueList & ",@CCTRI_ClientTransID"
                        End If

                        ' On insert an empty Other is left out, while the UPDATE branch writes
                        ' NULL for it.
                        If dt.Other <> "" Then
                            .Parameters.AddWithValue("@Other", dt.Other)
                            fieldList = fieldList & ",Other"
                            valueList = valueList & ",@Other"
                        End If

                        ' Bound as text and never parsed as a Guid.
                        If dt.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", dt.ExternalGUID)
                            fieldList = fieldList & ",ExternalGUID"
                            valueList = valueList & ",@ExternalGUID"
                        End If

                        ' The fifteen custom fields are always in the INSERT, as NULL when empty.
                        ' Every column above is left out when empty and gets whatever the table
                        ' gives it by default.
                        If dt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", dt.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' These two appends sit outside the If, so CustomField1 is in both lists
                        ' whether its parameter carries text or DBNull.
                        fieldList = fieldList & ",CustomField1"
                        valueList = valueList & ",@CustomField1"

                        If dt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", dt.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        ' Same always-present pair.
                        fieldList = fieldList & ",CustomField2"
                        valueList = valueList & ",@CustomField2"

                        If dt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", dt.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        ' Always present, NULL when empty.
                        fieldList = fieldList & ",CustomField3"
                        valueList = valueList & ",@CustomField3"

                        If dt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", dt.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField4"
                        valueList = valueList & ",@CustomField4"

                        If dt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", dt.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField5"
                        valueList = valueList & ",@CustomField5"

                        If dt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", dt.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField6"
                        valueList = valueList & ",@CustomField6"

                        If dt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", dt.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField7"
                        valueList = valueList & ",@CustomField7"

                        If dt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", dt.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField8"
                        valueList = valueList & ",@CustomField8"

                        If dt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", dt.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField9"
                        valueList = valueList & ",@CustomField9"

                        If dt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", dt.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField10"
                        valueList = valueList & ",@CustomField10"

                        If dt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", dt.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField11"
                        valueList = valueList & ",@CustomField11"

                        If dt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", dt.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField12"
                        valueList = valueList & ",@CustomField12"

                        If dt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", dt.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField13"
                        valueList = valueList & ",@CustomField13"

                        If dt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", dt.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        ' Always present.
                        fieldList = fieldList & ",CustomField14"
                        valueList = valueList & ",@CustomField14"

                        If dt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", dt.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' The last always-present column. Only UserData can follow.
                        fieldList = fieldList & ",CustomField15"
                        valueList = valueList & ",@CustomField15"

                        ' UserData is written only when it has a value. When it is empty, the
                        ' column is left out of the INSERT.
                        If dt.UserData <> "" Then
                            ' Its parameter is bound last, matching its place at the end of both
                            ' lists.
                            .Parameters.AddWithValue("@UserData", dt.UserData)
                            fieldList = fieldList & ",UserData"
                            valueList = valueList & ",@UserData"
                        End If

                        ' With only TxnID and TxnDate set, this gives "INSERT INTO salesreceipt (
                        ' TxnID,TxnDate,CustomField1,...,CustomField15 ) VALUES (
                        ' @TxnID,@TxnDate,@CustomField1,...,@CustomField15 )". That is 17 columns
                        ' and 17 parameters in the same order.
                        insertString = insertString & fieldList & " ) VALUES ( " & valueList & " )"

                        ' The same connection serves the lookup, the header write and every line
                        ' and group insert in the later passes.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = insertString
                    End With

                    ' As with UPDATE, the affected-row count is not read.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the statement returns, so a failed insert is not added to
                    ' the total.
                    gRowsAdded = gRowsAdded + 1
                End If
                ' Reports the receipts updated and added so far against gtotalRecord. Failed
                ' receipts are not counted, so the count can finish below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Line and group counts are added only for receipts whose header row was written.
                ' They become the totals passed to ChildRecordEvent in the passes below.
                tParentRows = tParentRows + dt.salesReceiptLineRetList.Count
                ' Added right after tParentRows. Both are skipped when anything earlier in the Try
                ' throws, so a failed header adds none of its lines or groups to the totals.
                tParentGroupRows = tParentGroupRows + dt.salesReceiptLineGroupRetList.Count
            Catch ex As Exception
                ' Only the statement text with its placeholders is logged, not the values. The
                ' loop then goes on with the next receipt, so one bad record does not stop the
                ' batch, and rows already written stay.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dt.TxnID & ". " & insertString & " " & ex.Message, gMyName, False)
                ' NewError gets only the message. The TxnID and the statement text appear only in
                ' the log entry above.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next


        ' Lines and groups are written only when this setting is on. Otherwise the lines stored in
        ' Access stay as they were.
        If gSupportSubTablesPopulate = True Then

            ' This pass walks the whole list again, including receipts whose header row failed
            ' above.
            For Each dt As SalesReceipt In _salesReceiptList
                ' A receipt with no lines is skipped entirely, delete included, so lines already
                ' stored for it stay in place. Both line lists on every receipt must be set, even
                ' if empty, because this Count check sits outside the Try.
                If dt.salesReceiptLineRetList.Count > 0 Then

                    ' The cancel check, the DeleteChildRecordFromDB call and every insert share
                    ' this one Try. An exception from the delete call also skips all of this
                    ' receipt's line inserts.
                    Try
                        ' Checked per receipt, not per line, so a receipt already started is
                        ' finished before a cancel takes effect. Lines of earlier receipts stay
                        ' written.
                        If gCancel = True Then
                            ' Raised before this receipt's delete call runs, so its stored lines
                            ' are untouched. Headers from the first pass and lines of earlier
                            ' receipts stay.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Runs before any line of this receipt is inserted. The receipt's lines
                        ' are then written in full from salesReceiptLineRetList.
                        DeleteChildRecordFromDB("salesreceiptlineret", dt.TxnID)

                        ' Raised once for each receipt that has lines. Handlers see
                        ' "SalesReceiptLineRet" once per such receipt, then ChildTableEvent("")
                        ' after each one that finishes.
                        RaiseEvent ChildTableEvent("SalesReceiptLineRet")
                        ' Raised with the same text for each receipt that has lines.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")

                        ' Reset for each receipt, so progress restarts at 1. With two receipts of
                        ' 3 and 2 lines, tParentRows is 5 and the events are (1,5), (2,5), (3,5),
                        ' then (1,5), (2,5).
                        Dim tParentChildLoop As Long = 0
                        ' No command here joins a transaction, so each insert stands on its own. A
                        ' failure part way through keeps the lines already inserted for this
                        ' receipt and skips the rest of them.
                        For Each detailobj As SalesReceiptLineRet In dt.salesReceiptLineRetList
                            ' Incremented before the event, so the first line reports 1, not 0.
                            tParentChildLoop = tParentChildLoop + 1
                            ' Reports this line's position within the receipt, counting from 1,
                            ' against the total gathered in the first pass.
                            RaiseEvent ChildRecordEvent(tParentChildLoop, tParentRows)

                            ' Declared inside the line loop, so each line's lists start empty.
                            Dim fieldList As String = ""
                            Dim valueList As String = ""
                            ' Plain lines go to salesreceiptlineret. Lines inside groups go to the
                            ' same table in the group pass.
                            insertString = "INSERT INTO salesreceiptlineret" + " ( "

                            ' A fresh command for each line, so no parameter carries over from the
                            ' previous line.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID is the only column here added without a leading comma.
                                ' Every other block relies on it being present and first.
                                If detailobj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", detailobj.TxnLineID)
                                    fieldList = fieldList & "TxnLineID"
                                    valueList = valueList & "@TxnLineID"
                                End If


                                ' Left out when empty, like every non-custom column of the line.
                                If detailobj.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", detailobj.ItemRef_ListID)
                                    fieldList = fieldList & ",ItemRef_ListID"
                                    valueList = valueList & ",@ItemRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", detailobj.ItemRef_FullName)
                                    fieldList = fieldList & ",ItemRef_FullName"
                                    valueList = valueList & ",@ItemRef_FullName"
                                End If

                                ' DESC is an SQL keyword, so the column name is bracketed.
                                If detailobj.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", detailobj.Desc)
                                    fieldList = fieldList & ",[Desc]"
                                    valueList = valueList & ",@FooDesc"
                                End If

                                ' Convert.ToDecimal keeps a fractional quantity, so "2.5" binds as
                                ' 2.5. A negative such as "-1" is accepted too.
                                If detailobj.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(detailobj.Quantity))
                                    fieldList = fieldList & ",Quantity"
                                    valueList = valueList & ",@Quantity"
                                End If

                                ' Stored as the given text.
                                If detailobj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", detailobj.UnitOfMeasure)
                                    fieldList = fieldList & ",UnitOfMeasure"
                                    valueList = valueList & ",@UnitOfMeasure"
                                End If

                                ' Left out when empty.
                                If detailobj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", detailobj.OverrideUOMSetRef_ListID)
                                    fieldList = fieldList & ",OverrideUOMSetRef_ListID"
                                    valueList = valueList & ",@OverrideUOMSetRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", detailobj.OverrideUOMSetRef_FullName)
                                    fieldList = fieldList & ",OverrideUOMSetRef_FullName"
                                    valueList = valueList & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate uses the same current-culture decimal rules as the header
                                ' amounts.
                                If detailobj.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(detailobj.Rate))
                                    fieldList = fieldList & ",Rate"
                                    valueList = valueList & ",@Rate"
                                End If

                                ' Rate and RatePercent are independent. Both, one or neither can
                                ' be written for a line.
                                If detailobj.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(detailobj.RatePercent))
                                    fieldList = fieldList & ",RatePercent"
                                    valueList = valueList & ",@RatePercent"
                                End If

                                ' Left out when empty.
                                If detailobj.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", detailobj.ClassRef_ListID)
                                    fieldList = fieldList & ",ClassRef_ListID"
                                    valueList = valueList & ",@ClassRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", detailobj.ClassRef_FullName)
                                    fieldList = fieldList & ",ClassRef_FullName"
                                    valueList = valueList & ",@ClassRef_FullName"
                                End If

                                ' Stored as given, with no check against Quantity times Rate. A
                                ' line of 3 at 2.50 with an Amount of 8 is written unchanged.
                                If detailobj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(detailobj.Amount))
                                    fieldList = fieldList & ",Amount"
                                    valueList = valueList & ",@Amount"
                                End If

                                ' Same decimal rules. Not computed from Amount.
                                If detailobj.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(detailobj.TaxAmount))
                                    fieldList = fieldList & ",TaxAmount"
                                    valueList = valueList & ",@TaxAmount"
                                End If

                                ' Left out when empty.
                                If detailobj.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", detailobj.InvSiteRef_ListID)
                                    fieldList = fieldList & ",InvSiteRef_ListID"
                                    valueList = valueList & ",@InvSiteRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", detailobj.InvSiteRef_FullName)
                                    fieldList = fieldList & ",InvSiteRef_FullName"
                                    valueList = valueList & ",@InvSiteRef_FullName"
                                End If

                                ' Left out when empty.
                                If detailobj.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", detailobj.InvSiteLocRef_ListID)
                                    fieldList = fieldList & ",InvSiteLocRef_ListID"
                                    valueList = valueList & ",@InvSiteLocRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", detailobj.InvSiteLocRef_FullName)
                                    fieldList = fieldList & ",InvSiteLocRef_FullName"
                                    valueList = valueList & ",@InvSiteLocRef_FullName"
                                End If

                                ' Stored as text, so leading zeros stay.
                                If detailobj.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", detailobj.SerialNumber)
                                    fieldList = fieldList & ",SerialNumber"
                                    valueList = valueList & ",@SerialNumber"
                                End If

                                ' Stored as text when present.
                                If detailobj.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", detailobj.LotNumber)
                                    fieldList = fieldList & ",LotNumber"
                                    valueList = valueList & ",@LotNumber"
                                End If

                                ' Parsed with the current culture. Text it cannot read ends this
                                ' receipt's line inserts.
                                If detailobj.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(detailobj.ServiceDate))
                                    fieldList = fieldList & ",ServiceDate"
                                    valueList = valueList & ",@ServiceDate"
                                End If

                                ' Left out when empty.
                                If detailobj.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", detailobj.SalesTaxCodeRef_ListID)
                                    fieldList = fieldList & ",SalesTaxCodeRef_ListID"
                                    valueList = valueList & ",@SalesTaxCodeRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", detailobj.SalesTaxCodeRef_FullName)
                                    fieldList = fieldList & ",SalesTaxCodeRef_FullName"
                                    valueList = valueList & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' Unlike the header's Other, Other1 and Other2 are left out when
                                ' empty.
                                If detailobj.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", detailobj.Other1)
                                    fieldList = fieldList & ",Other1"
                                    valueList = valueList & ",@Other1"
                                End If

                                ' Bound as given when present.
                                If detailobj.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", detailobj.Other2)
                                    fieldList = fieldList & ",Other2"
                                    valueList = valueList & ",@Other2"
                                End If

                                ' The line's card fields follow the same omit-when-empty rule as
                                ' on insert of the header.
                                If detailobj.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", detailobj.CCTII_CreditCardNumber)
                                    fieldList = fieldList & ",CCTII_CreditCardNumber"
                                    valueList = valueList & ",@CCTII_CreditCardNumber"
                                End If

                                ' "07" parses to 7, with no range check.
                                If detailobj.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(detailobj.CCTII_ExpirationMonth))
                                    fieldList = fieldList & ",CCTII_ExpirationMonth"
                                    valueList = valueList & ",@CCTII_ExpirationMonth"
                                End If

                                ' Bound as the number given.
                                If detailobj.CCTII_ExpirationYear <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(detailobj.CCTII_ExpirationYear))
                                    fieldList = fieldList & ",CCTII_ExpirationYear"
                                    valueList = valueList & ",@CCTII_ExpirationYear"
                                End If

                                ' Free text.
                                If detailobj.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", detailobj.CCTII_NameOnCard)
                                    fieldList = fieldList & ",CCTII_NameOnCard"
                                    valueList = valueList & ",@CCTII_NameOnCard"
                                End If

                                ' Bound as given.
                                If detailobj.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", detailobj.CCTII_CreditCardAddress)
                                    fieldList = fieldList & ",CCTII_CreditCardAddress"
                                    valueList = valueList & ",@CCTII_CreditCardAddress"
                                End If

                                ' Text keeps a leading zero.
                                If detailobj.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", detailobj.CCTII_CreditCardPostalCode)
                                    fieldList = fieldList & ",CCTII_CreditCardPostalCode"
                                    valueList = valueList & ",@CCTII_CreditCardPostalCode"
                                End If

                                ' Not parsed.
                                If detailobj.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", detailobj.CCTII_CommercialCardCode)
                                    fieldList = fieldList & ",CCTII_CommercialCardCode"
                                    valueList = valueList & ",@CCTII_CommercialCardCode"
                                End If

                                ' Stored as given.
                                If detailobj.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", detailobj.CCTII_TransactionMode)
                                    fieldList = fieldList & ",CCTII_TransactionMode"
                                    valueList = valueList & ",@CCTII_TransactionMode"
                                End If

                                ' Stored as given.
                                If detailobj.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", detailobj.CCTII_CreditCardTxnType)
                                    fieldList = fieldList & ",CCTII_CreditCardTxnType"
                                    valueList = valueList & ",@CCTII_CreditCardTxnType"
                                End If

                                ' Parsed as an Integer. Text it cannot read ends the receipt's
                                ' line inserts.
                                If detailobj.CCTRI_ResultCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(detailobj.CCTRI_ResultCode))
                                    fieldList = fieldList & ",CCTRI_ResultCode"
                                    valueList = valueList & ",@CCTRI_ResultCode"
                                End If

                                ' Free text.
                                If detailobj.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", detailobj.CCTRI_ResultMessage)
                                    fieldList = fieldList & ",CCTRI_ResultMessage"
                                    valueList = valueList & ",@CCTRI_ResultMessage"
                                End If

                                ' Kept as text.
                                If detailobj.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", detailobj.CCTRI_CreditCardTransID)
                                    fieldList = fieldList & ",CCTRI_CreditCardTransID"
                                    valueList = valueList & ",@CCTRI_CreditCardTransID"
                                End If

                                ' Bound as given.
                                If detailobj.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", detailobj.CCTRI_MerchantAccountNumber)
                                    fieldList = fieldList & ",CCTRI_MerchantAccountNumber"
                                    valueList = valueList & ",@CCTRI_MerchantAccountNumber"
                                End If

                                ' Stored as given.
                                If detailobj.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", detailobj.CCTRI_AuthorizationCode)
                                    fieldList = fieldList & ",CCTRI_AuthorizationCode"
                                    valueList = valueList & ",@CCTRI_AuthorizationCode"
                                End If

                                ' Stored as given.
                                If detailobj.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", detailobj.CCTRI_AVSStreet)
                                    fieldList = fieldList & ",CCTRI_AVSStreet"
                                    valueList = valueList & ",@CCTRI_AVSStreet"
                                End If

                                ' Stored as given.
                                If detailobj.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", detailobj.CCTRI_AVSZip)
                                    fieldList = fieldList & ",CCTRI_AVSZip"
                                    valueList = valueList & ",@CCTRI_AVSZip"
                                End If

                                ' Stored as given.
                                If detailobj.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", detailobj.CCTRI_CardSecurityCodeMatch)
                                    fieldList = fieldList & ",CCTRI_CardSecurityCodeMatch"
                                    valueList = valueList & ",@CCTRI_CardSecurityCodeMatch"
                                End If

                                ' Not parsed.
                                If detailobj.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", detailobj.CCTRI_ReconBatchID)
                                    fieldList = fieldList & ",CCTRI_ReconBatchID"
                                    valueList = valueList & ",@CCTRI_ReconBatchID"
                                End If

                                ' Parsed as an Integer.
                                If detailobj.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(detailobj.CCTRI_PaymentGroupingCode))
                                    fieldList = fieldList & ",CCTRI_PaymentGroupingCode"
                                    valueList = valueList & ",@CCTRI_PaymentGroupingCode"
                                End If

                                ' Stored as given.
                                If detailobj.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", detailobj.CCTRI_PaymentStatus)
                                    fieldList = fieldList & ",CCTRI_PaymentStatus"
                                    valueList = valueList & ",@CCTRI_PaymentStatus"
                                End If

                                ' Same Convert.ToDateTime rules as the header dates.
                                If detailobj.CCTRI_TxnAuthorizationTime <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(detailobj.CCTRI_TxnAuthorizationTime))
                                    fieldList = fieldList & ",CCTRI_TxnAuthorizationTime"
                                    valueList = valueList & ",@CCTRI_TxnAuthorizationTime"
                                End If

                                ' A value above 2147483647 throws.
                                If detailobj.CCTRI_TxnAuthorizationStamp <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(detailobj.CCTRI_TxnAuthorizationStamp))
                                    fieldList = fieldList & ",CCTRI_TxnAuthorizationStamp"
                                    valueList = valueList & ",@CCTRI_TxnAuthorizationStamp"
                                End If

                                ' The last CCTRI_ column of the line.
                                If detailobj.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", detailobj.CCTRI_ClientTransID)
                                    fieldList = fieldList & ",CCTRI_ClientTransID"
                                    valueList = valueList & ",@CCTRI_ClientTransID"
                                End If

                                ' The line's fifteen custom fields are always in the INSERT, as
                                ' NULL when empty, the same as on the header insert.
                                If detailobj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", detailobj.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Appended outside the If, so the column is listed whichever
                                ' branch ran.
                                fieldList = fieldList & ",CustomField1"
                                valueList = valueList & ",@CustomField1"

                                If detailobj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", detailobj.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                ' Same always-present pair.
                                fieldList = fieldList & ",CustomField2"
                                valueList = valueList & ",@CustomField2"

                                If detailobj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", detailobj.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField3"
                                valueList = valueList & ",@CustomField3"

                                If detailobj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", detailobj.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField4"
                                valueList = valueList & ",@CustomField4"

                                If detailobj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", detailobj.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField5"
                                valueList = valueList & ",@CustomField5"

                                If detailobj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", detailobj.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField6"
                                valueList = valueList & ",@CustomField6"

                                If detailobj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", detailobj.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField7"
                                valueList = valueList & ",@CustomField7"

                                If detailobj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", detailobj.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField8"
                                valueList = valueList & ",@CustomField8"

                                If detailobj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", detailobj.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField9"
                                valueList = valueList & ",@CustomField9"

                                If detailobj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", detailobj.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField10"
                                valueList = valueList & ",@CustomField10"

                                If detailobj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", detailobj.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField11"
                                valueList = valueList & ",@CustomField11"

                                If detailobj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", detailobj.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField12"
                                valueList = valueList & ",@CustomField12"

                                If detailobj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", detailobj.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField13"
                                valueList = valueList & ",@CustomField13"

                                If detailobj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", detailobj.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField14"
                                valueList = valueList & ",@CustomField14"

                                If detailobj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", detailobj.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                ' The last always-present column of the line.
                                fieldList = fieldList & ",CustomField15"
                                valueList = valueList & ",@CustomField15"

                                ' Each parent key is written only when it has a value. When it is
                                ' empty, that column is left out.
                                If detailobj.PARENT_IDKEY <> "" Then
                                    ' The value comes from the line object itself. This method
                                    ' never copies dt.TxnID into it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", detailobj.PARENT_IDKEY)
                                    fieldList = fieldList & ",PARENT_IDKEY"
                                    valueList = valueList & ",@PARENT_IDKEY"
                                End If
                                ' A plain line is written with GroupPARENT_IDKEY only when the
                                ' line object carries one.
                                If detailobj.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", detailobj.GroupPARENT_IDKEY)
                                    fieldList = fieldList & ",GroupPARENT_IDKEY"
                                    valueList = valueList & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Any other value is sent as
                                ' text.
                                If detailobj.SeqNum <> -1 Then
                                    ' ToString turns a SeqNum of 0 into "0", which is still
                                    ' written. Only -1 is left out.
                                    .Parameters.AddWithValue("@SeqNum", detailobj.SeqNum.ToString)
                                    fieldList = fieldList & ",SeqNum"
                                    valueList = valueList & ",@SeqNum"
                                End If

                                ' With only TxnLineID and Amount set and SeqNum -1, this gives
                                ' "INSERT INTO salesreceiptlineret (
                                ' TxnLineID,Amount,CustomField1,...,CustomField15 ) VALUES (
                                ' @TxnLineID,@Amount,@CustomField1,...,@CustomField15 )".
                                insertString = insertString & fieldList & " ) VALUES ( " & valueList & " )"

                                ' The line command is attached to the same connection as the
                                ' header writes.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = insertString
                            End With

                            commandAccess.ExecuteNonQuery()
                            ' Dispose is reached only when the insert returned.
                            commandAccess.Dispose()

                        Next

                        ' Raised only when every line of the receipt was written. After a failure
                        ' it is not raised for this receipt.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failed line skips the rest of this receipt's lines. The next receipt
                        ' is still processed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dt.TxnID & ". " & insertString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try

                End If
            Next

            ' Runs only after the plain-line pass has finished for every receipt, so all plain
            ' lines of the batch are written before any group.
            For Each dt As SalesReceipt In _salesReceiptList
                ' As in the plain-line pass, a receipt with no groups is skipped, delete included,
                ' and this Count check sits outside the Try.
                If dt.salesReceiptLineGroupRetList.Count > 0 Then

                    ' One Try covers the delete call, every group of the receipt and every line
                    ' inside those groups.
                    Try
                        ' Checked per receipt, not per group. Groups of earlier receipts stay
                        ' written.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Exit Sub leaves later receipts' groups unwritten, while their plain
                            ' lines from the previous pass are already stored.
                            Exit Sub
                        End If

                        ' Runs before any group of this receipt is inserted. The groups are then
                        ' written in full from salesReceiptLineGroupRetList.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", dt.TxnID)

                        ' Raised once for each receipt that has groups, before its first group
                        ' insert.
                        RaiseEvent ChildTableEvent("SalesReceiptLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")

                        ' Reset per receipt and raised once per group. Groups of 2 and 1 in two
                        ' receipts give (1,3), (2,3), then (1,3).
                        Dim tParentChildLoop As Long = 0
                        ' Each group is written in full, row then lines, before the next group
                        ' starts.
                        For Each detailobj As SalesReceiptLineGroupRet In dt.salesReceiptLineGroupRetList
                            tParentChildLoop = tParentChildLoop + 1
                            ' The counter here counts group rows only. Lines inside a group are
                            ' not counted.
                            RaiseEvent ChildRecordEvent(tParentChildLoop, tParentGroupRows)

                            ' Declared once per group and reused for that group's lines, which is
                            ' why the inner loop clears them.
                            Dim fieldList As String = ""
                            Dim valueList As String = ""
                            ' Group rows go to their own table. Their lines go to
                            ' salesreceiptlineret.
                            insertString = "INSERT INTO salesreceiptlinegroupret" + " ( "

                            ' A fresh command for each group row.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()

                                ' The same TxnLineID is later passed to
                                ' DeleteChildGroupRecordFromDB for this group's lines.
                                If detailobj.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", detailobj.TxnLineID)
                                    fieldList = fieldList & "TxnLineID"
                                    valueList = valueList & "@TxnLineID"
                                End If

                                ' Left out when empty.
                                If detailobj.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", detailobj.ItemGroupRef_ListID)
                                    fieldList = fieldList & ",ItemGroupRef_ListID"
                                    valueList = valueList & ",@ItemGroupRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", detailobj.ItemGroupRef_FullName)
                                    fieldList = fieldList & ",ItemGroupRef_FullName"
                                    valueList = valueList & ",@ItemGroupRef_FullName"
                                End If

                                ' Bracketed and bound through @FooDesc, as on plain lines.
                                If detailobj.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", detailobj.Desc)
                                    fieldList = fieldList & ",[Desc]"
                                    valueList = valueList & ",@FooDesc"
                                End If

                                ' Same decimal rules as line quantities.
                                If detailobj.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(detailobj.Quantity))
                                    fieldList = fieldList & ",Quantity"
                                    valueList = valueList & ",@Quantity"
                                End If

                                ' Stored as the given text.
                                If detailobj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", detailobj.UnitOfMeasure)
                                    fieldList = fieldList & ",UnitOfMeasure"
                                    valueList = valueList & ",@UnitOfMeasure"
                                End If

                                ' Left out when empty.
                                If detailobj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", detailobj.OverrideUOMSetRef_ListID)
                                    fieldList = fieldList & ",OverrideUOMSetRef_ListID"
                                    valueList = valueList & ",@OverrideUOMSetRef_ListID"
                                End If

                                ' Bound as given when present.
                                If detailobj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", detailobj.OverrideUOMSetRef_FullName)
                                    fieldList = fieldList & ",OverrideUOMSetRef_FullName"
                                    valueList = valueList & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Convert.ToBoolean accepts only "true" or "false", in any letter
                                ' case. Any other text throws and ends the group pass for this
                                ' receipt.
                                If detailobj.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(detailobj.IsPrintItemsInGroup))
                                    fieldList = fieldList & ",IsPrintItemsInGroup"
                                    valueList = valueList & ",@IsPrintItemsInGroup"
                                End If

                                ' Stored as given, not checked against the sum of the group's line
                                ' amounts.
                                If detailobj.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(detailobj.TotalAmount))
                                    fieldList = fieldList & ",TotalAmount"
                                    valueList = valueList & ",@TotalAmount"
                                End If

                                ' Parsed with the current culture.
                                If detailobj.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(detailobj.ServiceDate))
                                    fieldList = fieldList & ",ServiceDate"
                                    valueList = valueList & ",@ServiceDate"
                                End If

                                ' The group's fifteen custom fields are always in the INSERT, as
                                ' NULL when empty.
                                If detailobj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", detailobj.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Appended outside the If, so the column is listed whichever
                                ' branch ran.
                                fieldList = fieldList & ",CustomField1"
                                valueList = valueList & ",@CustomField1"

                                If detailobj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", detailobj.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField2"
                                valueList = valueList & ",@CustomField2"

                                If detailobj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", detailobj.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField3"
                                valueList = valueList & ",@CustomField3"

                                If detailobj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", detailobj.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField4"
                                valueList = valueList & ",@CustomField4"

                                If detailobj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", detailobj.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField5"
                                valueList = valueList & ",@CustomField5"

                                If detailobj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", detailobj.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField6"
                                valueList = valueList & ",@CustomField6"

                                If detailobj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", detailobj.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField7"
                                valueList = valueList & ",@CustomField7"

                                If detailobj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", detailobj.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField8"
                                valueList = valueList & ",@CustomField8"

                                If detailobj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", detailobj.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField9"
                                valueList = valueList & ",@CustomField9"

                                If detailobj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", detailobj.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField10"
                                valueList = valueList & ",@CustomField10"

                                If detailobj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", detailobj.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField11"
                                valueList = valueList & ",@CustomField11"

                                If detailobj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", detailobj.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField12"
                                valueList = valueList & ",@CustomField12"

                                If detailobj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", detailobj.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField13"
                                valueList = valueList & ",@CustomField13"

                                If detailobj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", detailobj.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                ' Always present.
                                fieldList = fieldList & ",CustomField14"
                                valueList = valueList & ",@CustomField14"

                                If detailobj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", detailobj.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                ' The last always-present group column.
                                fieldList = fieldList & ",CustomField15"
                                valueList = valueList & ",@CustomField15"

                                ' Taken from the group object. It is written only when it has a
                                ' value.
                                If detailobj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", detailobj.PARENT_IDKEY)
                                    fieldList = fieldList & ",PARENT_IDKEY"
                                    valueList = valueList & ",@PARENT_IDKEY"
                                End If
                                ' Written only when the group object carries one.
                                If detailobj.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", detailobj.GroupPARENT_IDKEY)
                                    fieldList = fieldList & ",GroupPARENT_IDKEY"
                                    valueList = valueList & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out. Any other value is sent as
                                ' text.
                                If detailobj.SeqNum <> -1 Then
                                    ' A SeqNum of 0 is written as "0". Only -1 is left out.
                                    .Parameters.AddWithValue("@SeqNum", detailobj.SeqNum.ToString)
                                    fieldList = fieldList & ",SeqNum"
                                    valueList = valueList & ",@SeqNum"
                                End If

                                ' With only TxnLineID and TotalAmount set and SeqNum -1, this
                                ' gives "INSERT INTO salesreceiptlinegroupret (
                                ' TxnLineID,TotalAmount,CustomField1,...,CustomField15 ) VALUES (
                                ' @TxnLineID,@TotalAmount,@CustomField1,...,@CustomField15 )": 17
                                ' columns and 17 parameters.
                                insertString = insertString & fieldList & " ) VALUES ( " & valueList & " )"

                                ' The same connection as every other statement in the method.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = insertString
                            End With

                            ' The group row is written before its lines. If this insert throws,
                            ' the group's lines and the remaining groups of this receipt are
                            ' skipped, but groups already written stay.
                            commandAccess.ExecuteNonQuery()
                            ' Reached only when the group insert returned, before the group's
                            ' lines are handled.
                            commandAccess.Dispose()

                            '''''''''''''''''sub line
                            DeleteChildGroupRecordFromDB("salesreceiptlineret", detailobj.TxnLineID)

                            ' Lines inside a group go to the same salesreceiptlineret table as
                            ' plain lines. The call just above is keyed by the group's TxnLineID,
                            ' not the receipt's TxnID. It runs for every group, even when this
                            ' list is empty.
                            For Each detailobjline As SalesReceiptLineRet In detailobj.salesReceiptLineRetList

                                ' fieldList and valueList still hold the group row's columns from
                                ' above. Without this reset, each line insert would start with the
                                ' group's column list.
                                fieldList = ""
                                ' Cleared together with fieldList, so placeholders and columns
                                ' stay paired from an empty start.
                                valueList = ""
                                ' Group lines are built with the same columns and rules as plain
                                ' lines.
                                insertString = "INSERT INTO salesreceiptlineret" + " ( "

                                ' No ChildRecordEvent is raised for group lines, so progress moves
                                ' only per group.
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()

                                    ' As on plain lines, TxnLineID is the only column added
                                    ' without a leading comma.
                                    If detailobjline.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", detailobjline.TxnLineID)
                                        fieldList = fieldList & "TxnLineID"
                                        valueList = valueList & "@TxnLineID"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", detailobjline.ItemRef_ListID)
                                        fieldList = fieldList & ",ItemRef_ListID"
                                        valueList = valueList & ",@ItemRef_ListID"
                                    End If

                                    ' Bound as given when present.
                                    If detailobjline.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", detailobjline.ItemRef_FullName)
                                        fieldList = fieldList & ",ItemRef_FullName"
                                        valueList = valueList & ",@ItemRef_FullName"
                                    End If

                                    ' Bracketed and bound through @FooDesc.
                                    If detailobjline.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", detailobjline.Desc)
                                        fieldList = fieldList & ",[Desc]"
                                        valueList = valueList & ",@FooDesc"
                                    End If

                                    ' Same decimal rules as plain-line quantities.
                                    If detailobjline.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(detailobjline.Quantity))
                                        fieldList = fieldList & ",Quantity"
                                        valueList = valueList & ",@Quantity"
                                    End If

                                    ' Stored as the given text.
                                    If detailobjline.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", detailobjline.UnitOfMeasure)
                                        fieldList = fieldList & ",UnitOfMeasure"
                                        valueList = valueList & ",@UnitOfMeasure"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", detailobjline.OverrideUOMSetRef_ListID)
                                        fieldList = fieldList & ",OverrideUOMSetRef_ListID"
                                        valueList = valueList & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    ' Bound as given when present.
                                    If detailobjline.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", detailobjline.OverrideUOMSetRef_FullName)
                                        fieldList = fieldList & ",OverrideUOMSetRef_FullName"
                                        valueList = valueList & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    ' Current-culture decimal parse.
                                    If detailobjline.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(detailobjline.Rate))
                                        fieldList = fieldList & ",Rate"
                                        valueList = valueList & ",@Rate"
                                    End If

                                    ' Independent of Rate.
                                    If detailobjline.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(detailobjline.RatePercent))
                                        fieldList = fieldList & ",RatePercent"
                                        valueList = valueList & ",@RatePercent"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", detailobjline.ClassRef_ListID)
                                        fieldList = fieldList & ",ClassRef_ListID"
                                        valueList = valueList & ",@ClassRef_ListID"
                                    End If

                                    ' Bound as given when present.
                                    If detailobjline.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", detailobjline.ClassRef_FullName)
                                        fieldList = fieldList & ",ClassRef_FullName"
                                        valueList = valueList & ",@ClassRef_FullName"
                                    End If

                                    ' Stored as given, not computed from Quantity and Rate.
                                    If detailobjline.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(detailobjline.Amount))
                                        fieldList = fieldList & ",Amount"
                                        valueList = valueList & ",@Amount"
                                    End If

                                    ' Same decimal rules.
                                    If detailobjline.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(detailobjline.TaxAmount))
                                        fieldList = fieldList & ",TaxAmount"
                                        valueList = valueList & ",@TaxAmount"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", detailobjline.InvSiteRef_ListID)
                                        fieldList = fieldList & ",InvSiteRef_ListID"
                                        valueList = valueList & ",@InvSiteRef_ListID"
                                    End If

                                    ' Bound as given when present.
                                    If detailobjline.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", detailobjline.InvSiteRef_FullName)
                                        fieldList = fieldList & ",InvSiteRef_FullName"
                                        valueList = valueList & ",@InvSiteRef_FullName"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", detailobjline.InvSiteLocRef_ListID)
                                        fieldList = fieldList & ",InvSiteLocRef_ListID"
                                        valueList = valueList & ",@InvSiteLocRef_ListID"
                                    End If

                                    ' Bound as given when present.
                                    If detailobjline.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", detailobjline.InvSiteLocRef_FullName)
                                        fieldList = fieldList & ",InvSiteLocRef_FullName"
                                        valueList = valueList & ",@InvSiteLocRef_FullName"
                                    End If

                                    ' Kept as text.
                                    If detailobjline.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", detailobjline.SerialNumber)
                                        fieldList = fieldList & ",SerialNumber"
                                        valueList = valueList & ",@SerialNumber"
                                    End If

                                    ' Kept as text.
                                    If detailobjline.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", detailobjline.LotNumber)
                                        fieldList = fieldList & ",LotNumber"
                                        valueList = valueList & ",@LotNumber"
                                    End If

                                    ' Current-culture date parse. Text it cannot read ends this
                                    ' receipt's group pass.
                                    If detailobjline.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(detailobjline.ServiceDate))
                                        fieldList = fieldList & ",ServiceDate"
                                        valueList = valueList & ",@ServiceDate"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", detailobjline.SalesTaxCodeRef_ListID)
                                        fieldList = fieldList & ",SalesTaxCodeRef_ListID"
                                        valueList = valueList & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    ' Bound as given when present.
                                    If detailobjline.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", detailobjline.SalesTaxCodeRef_FullName)
                                        fieldList = fieldList & ",SalesTaxCodeRef_FullName"
                                        valueList = valueList & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", detailobjline.Other1)
                                        fieldList = fieldList & ",Other1"
                                        valueList = valueList & ",@Other1"
                                    End If

                                    ' Left out when empty.
                                    If detailobjline.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", detailobjline.Other2)
                                        fieldList = fieldList & ",Other2"
                                        valueList = valueList & ",@Other2"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", detailobjline.CCTII_CreditCardNumber)
                                        fieldList = fieldList & ",CCTII_CreditCardNumber"
                                        valueList = valueList & ",@CCTII_CreditCardNumber"
                                    End If

                                    ' "07" parses to 7.
                                    If detailobjline.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(detailobjline.CCTII_ExpirationMonth))
                                        fieldList = fieldList & ",CCTII_ExpirationMonth"
                                        valueList = valueList & ",@CCTII_ExpirationMonth"
                                    End If

                                    ' Bound as the number given.
                                    If detailobjline.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(detailobjline.CCTII_ExpirationYear))
                                        fieldList = fieldList & ",CCTII_ExpirationYear"
                                        valueList = valueList & ",@CCTII_ExpirationYear"
                                    End If

                                    ' Free text.
                                    If detailobjline.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", detailobjline.CCTII_NameOnCard)
                                        fieldList = fieldList & ",CCTII_NameOnCard"
                                        valueList = valueList & ",@CCTII_NameOnCard"
                                    End If

                                    ' Bound as given.
                                    If detailobjline.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", detailobjline.CCTII_CreditCardAddress)
                                        fieldList = fieldList & ",CCTII_CreditCardAddress"
                                        valueList = valueList & ",@CCTII_CreditCardAddress"
                                    End If

                                    ' Text keeps a leading zero.
                                    If detailobjline.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", detailobjline.CCTII_CreditCardPostalCode)
                                        fieldList = fieldList & ",CCTII_CreditCardPostalCode"
                                        valueList = valueList & ",@CCTII_CreditCardPostalCode"
                                    End If

                                    ' Not parsed.
                                    If detailobjline.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", detailobjline.CCTII_CommercialCardCode)
                                        fieldList = fieldList & ",CCTII_CommercialCardCode"
                                        valueList = valueList & ",@CCTII_CommercialCardCode"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", detailobjline.CCTII_TransactionMode)
                                        fieldList = fieldList & ",CCTII_TransactionMode"
                                        valueList = valueList & ",@CCTII_TransactionMode"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", detailobjline.CCTII_CreditCardTxnType)
                                        fieldList = fieldList & ",CCTII_CreditCardTxnType"
                                        valueList = valueList & ",@CCTII_CreditCardTxnType"
                                    End If

                                    ' Parsed as an Integer.
                                    If detailobjline.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(detailobjline.CCTRI_ResultCode))
                                        fieldList = fieldList & ",CCTRI_ResultCode"
                                        valueList = valueList & ",@CCTRI_ResultCode"
                                    End If

                                    ' Free text.
                                    If detailobjline.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", detailobjline.CCTRI_ResultMessage)
                                        fieldList = fieldList & ",CCTRI_ResultMessage"
                                        valueList = valueList & ",@CCTRI_ResultMessage"
                                    End If

                                    ' Kept as text.
                                    If detailobjline.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", detailobjline.CCTRI_CreditCardTransID)
                                        fieldList = fieldList & ",CCTRI_CreditCardTransID"
                                        valueList = valueList & ",@CCTRI_CreditCardTransID"
                                    End If

                                    ' Bound as given.
                                    If detailobjline.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", detailobjline.CCTRI_MerchantAccountNumber)
                                        fieldList = fieldList & ",CCTRI_MerchantAccountNumber"
                                        valueList = valueList & ",@CCTRI_MerchantAccountNumber"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", detailobjline.CCTRI_AuthorizationCode)
                                        fieldList = fieldList & ",CCTRI_AuthorizationCode"
                                        valueList = valueList & ",@CCTRI_AuthorizationCode"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", detailobjline.CCTRI_AVSStreet)
                                        fieldList = fieldList & ",CCTRI_AVSStreet"
                                        valueList = valueList & ",@CCTRI_AVSStreet"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", detailobjline.CCTRI_AVSZip)
                                        fieldList = fieldList & ",CCTRI_AVSZip"
                                        valueList = valueList & ",@CCTRI_AVSZip"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", detailobjline.CCTRI_CardSecurityCodeMatch)
                                        fieldList = fieldList & ",CCTRI_CardSecurityCodeMatch"
                                        valueList = valueList & ",@CCTRI_CardSecurityCodeMatch"
                                    End If

                                    ' Not parsed.
                                    If detailobjline.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", detailobjline.CCTRI_ReconBatchID)
                                        fieldList = fieldList & ",CCTRI_ReconBatchID"
                                        valueList = valueList & ",@CCTRI_ReconBatchID"
                                    End If

                                    ' Parsed as an Integer.
                                    If detailobjline.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(detailobjline.CCTRI_PaymentGroupingCode))
                                        fieldList = fieldList & ",CCTRI_PaymentGroupingCode"
                                        valueList = valueList & ",@CCTRI_PaymentGroupingCode"
                                    End If

                                    ' Stored as given.
                                    If detailobjline.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", detailobjline.CCTRI_PaymentStatus)
                                        fieldList = fieldList & ",CCTRI_PaymentStatus"
                                        valueList = valueList & ",@CCTRI_PaymentStatus"
                                    End If

                                    ' Same Convert.ToDateTime rules.
                                    If detailobjline.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(detailobjline.CCTRI_TxnAuthorizationTime))
                                        fieldList = fieldList & ",CCTRI_TxnAuthorizationTime"
                                        valueList = valueList & ",@CCTRI_TxnAuthorizationTime"
                                    End If

                                    ' A value above 2147483647 throws.
                                    If detailobjline.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(detailobjline.CCTRI_TxnAuthorizationStamp))
                                        fieldList = fieldList & ",CCTRI_TxnAuthorizationStamp"
                                        valueList = valueList & ",@CCTRI_TxnAuthorizationStamp"
                                    End If

                                    ' The last CCTRI_ column of the group line.
                                    If detailobjline.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", detailobjline.CCTRI_ClientTransID)
                                        fieldList = fieldList & ",CCTRI_ClientTransID"
                                        valueList = valueList & ",@CCTRI_ClientTransID"
                                    End If

                                    ' The group line's fifteen custom fields are always in the
                                    ' INSERT, as NULL when empty.
                                    If detailobjline.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", detailobjline.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    ' Appended outside the If.
                                    fieldList = fieldList & ",CustomField1"
                                    valueList = valueList & ",@CustomField1"

                                    If detailobjline.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", detailobjline.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField2"
                                    valueList = valueList & ",@CustomField2"

                                    If detailobjline.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", detailobjline.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField3"
                                    valueList = valueList & ",@CustomField3"

                                    If detailobjline.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", detailobjline.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField4"
                                    valueList = valueList & ",@CustomField4"

                                    If detailobjline.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", detailobjline.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField5"
                                    valueList = valueList & ",@CustomField5"

                                    If detailobjline.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", detailobjline.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField6"
                                    valueList = valueList & ",@CustomField6"

                                    If detailobjline.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", detailobjline.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField7"
                                    valueList = valueList & ",@CustomField7"

                                    If detailobjline.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", detailobjline.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField8"
                                    valueList = valueList & ",@CustomField8"

                                    If detailobjline.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", detailobjline.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField9"
                                    valueList = valueList & ",@CustomField9"

                                    If detailobjline.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", detailobjline.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField10"
                                    valueList = valueList & ",@CustomField10"

                                    If detailobjline.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", detailobjline.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField11"
                                    valueList = valueList & ",@CustomField11"

                                    If detailobjline.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", detailobjline.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField12"
                                    valueList = valueList & ",@CustomField12"

                                    If detailobjline.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", detailobjline.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField13"
                                    valueList = valueList & ",@CustomField13"

                                    If detailobjline.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", detailobjline.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    ' Always present.
                                    fieldList = fieldList & ",CustomField14"
                                    valueList = valueList & ",@CustomField14"

                                    If detailobjline.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", detailobjline.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    ' The last always-present column of the group line.
                                    fieldList = fieldList & ",CustomField15"
                                    valueList = valueList & ",@CustomField15"

                                    ' Each parent key is written only when it has a value. When it
                                    ' is empty, that column is left out.
                                    If detailobjline.PARENT_IDKEY <> "" Then
                                        ' Taken from the line object. This method does not fill it
                                        ' from the group or the receipt.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", detailobjline.PARENT_IDKEY)
                                        fieldList = fieldList & ",PARENT_IDKEY"
                                        valueList = valueList & ",@PARENT_IDKEY"
                                    End If
                                    ' Written only when the line object carries one.
                                    If detailobjline.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", detailobjline.GroupPARENT_IDKEY)
                                        fieldList = fieldList & ",GroupPARENT_IDKEY"
                                        valueList = valueList & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 leaves the column out. Any other value is
                                    ' sent as text.
                                    If detailobjline.SeqNum <> -1 Then
                                        ' A SeqNum of 0 is written as "0".
                                        .Parameters.AddWithValue("@SeqNum", detailobjline.SeqNum.ToString)
                                        fieldList = fieldList & ",SeqNum"
                                        valueList = valueList & ",@SeqNum"
                                    End If

                                    ' With only TxnLineID and Amount set and SeqNum -1, this gives
                                    ' the same 17-column form as a plain line, "INSERT INTO
                                    ' salesreceiptlineret (
                                    ' TxnLineID,Amount,CustomField1,...,CustomField15 ) VALUES (
                                    ' ... )".
                                    insertString = insertString & fieldList & " ) VALUES ( " & valueList & " )"

                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = insertString
                                End With

                                ' A failure here leaves the group row and the lines before it
                                ' stored. It skips the rest of this group's lines and all later
                                ' groups of the receipt.
                                commandAccess.ExecuteNonQuery()
                                ' Reached only when the insert returned.
                                commandAccess.Dispose()
                            Next

                        Next

                        ' Raised only when every group and group line of the receipt was written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Any failure in a receipt's groups or group lines ends that receipt's
                        ' group pass here. The next receipt is still processed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & dt.TxnID & ". " & insertString & " " & ex.Message, gMyName, False)
                        ' NewError gets only the message. The TxnID and the last statement text
                        ' appear only in the log entry above.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try

                End If
            Next


        End If


    End Sub

End Class
