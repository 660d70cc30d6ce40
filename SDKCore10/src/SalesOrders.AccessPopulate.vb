Option Explicit On

Imports SDKCore10.QBFC13Lib
Imports GlobalVariable
Imports Enumerations

Partial Public Class SalesOrders
#Region "Populate Access DB"
    ''' <summary>
    ''' Populates salesorder table in Access DB
    ''' If the rec.txnid already exists in db then Updates else Inserts
    ''' </summary>
    Private Sub AccessPopulate(_salesOrderList As List(Of SalesOrder))

        ' Parent rows are written first, one order at a time. Linked transactions, order lines
        ' and line groups follow in three separate passes over the same list, and only when
        ' gSupportSubTablesPopulate is set. A cancel in the parent pass therefore skips every
        ' child pass.
        Dim strAccess As String = ""
        ' Holds the statement being built for the current row. All four passes reuse it and reset
        ' it only when they start a new row, so each Catch logs whatever text was built last. In a
        ' child pass, if DeleteChildRecordFromDB throws before the first insert of an order, the
        ' logged text is the statement built for an earlier row. The delete runs before the reset.
        Dim strSQLcmd As String = ""
        ' Holds the column list for each INSERT and is cleared before every row. The UPDATE path
        ' never touches it and writes its SET assignments straight into strSQLcmd. Its value
        ' carried over between passes has no meaning, so it must be reset before each use.
        Dim strSQLList As String = ""
        ' Holds the placeholder list, built in step with strSQLList. Both grow inside the same If
        ' block for each field. The nth name in the column list therefore always faces the nth
        ' placeholder here and the nth parameter added to the command.
        Dim strSQLVals As String = ""
        ' Declared outside the loop and set only by the lookup below. When the lookup is
        ' skipped it keeps its last value. The starting 0 selects INSERT. It is typed Object
        ' because ExecuteScalar returns the count boxed.
        Dim recordcnt As Object = 0
        ' These hold the total number of child rows across all orders, summed during the
        ' parent pass. They are passed as the "of" figure in the child progress events, while
        ' childRecordCnt counts within one order.
        Dim linkedtxncnt As Long = 0
        ' Holds the plain line counts summed across orders and is the total reported in the line
        ' pass. Member lines nested inside groups are not added here, and the group pass raises no
        ' per-line progress for them, so this figure covers ungrouped lines only.
        Dim salesorderlinerettxncnt As Long = 0
        ' Holds the group counts summed across orders. The group pass reports one progress step
        ' per group, so a group holding five member lines still advances the count by only one.
        Dim salesorderlinegroupretcnt As Long = 0
        ' Each order has its own Try, so a bad value in one order is logged and the loop
        ' carries on with the next order instead of aborting the batch.
        For Each itm In _salesOrderList
            ' Besides the lookup, the conversions and the write, this block also covers RaiseEvent
            ' RecordEvent and the child totals. Event handlers run synchronously inside
            ' RaiseEvent. An exception thrown by a listener therefore reaches the Catch below and
            ' is logged as a populate error, even though the row was already written and counted.
            Try
                'cancel requested
                If gCancel Then
                    ' Listeners are told of the cancel before the method returns. gCancel is only
                    ' read here and is never reset, so it is still set when control goes back to
                    ' the caller.
                    RaiseEvent CancelEvent()
                    ' Returning here leaves every order already written in place. No child
                    ' pass runs, because the child passes come after this loop.
                    Exit Sub
                End If

                ' Cleared at the start of each order so that a failure in the lookup logs an
                ' empty statement, not the one left over from the previous order.
                strSQLcmd = ""
                ' Raised once per order, before the lookup, so a listener receives this same text
                ' as many times as there are orders. RaiseEvent does nothing when no handler is
                ' attached, so the loop works the same with or without listeners.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")


                ' The existence lookup runs when any of the three flags holds. VB's Or
                ' evaluates all three operands. Nothing in this method changes these flags, so
                ' if none of them holds, recordcnt is never read from the database, stays 0,
                ' and every order takes the INSERT branch.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    'SELECT txnid FROM table 
                    strAccess = "SELECT COUNT(*) FROM salesorder" & " WHERE " & "TxnID" & " = @TxnID"
                    ' A new command is built for each lookup and carries only the @TxnID
                    ' parameter, so no parameters from a previous order can bind into it.
                    commandAccess = New OleDb.OleDbCommand(strAccess, oConnAccess)
                    ' A Nothing TxnID is sent as "" so the lookup always has a value to bind.
                    ' Only rows stored with an empty TxnID would match it.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(itm.TxnID, ""))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number
                    ' here rather than Nothing. The value is 0 when no row has this TxnID and 2
                    ' when two rows share it.
                    recordcnt = commandAccess.ExecuteScalar
                    ' The lookup command is released before commandAccess is pointed at a write
                    ' command. Disposing a command does not close the connection it used, so the
                    ' same oConnAccess serves the UPDATE or INSERT that follows.
                    commandAccess.Dispose()
                End If

                ' With Option Strict off, the boxed count from ExecuteScalar is compared
                ' late-bound against 0. Any positive count, including a count above 1 for a
                ' duplicated TxnID, takes the UPDATE path, and the UPDATE then touches every
                ' row with that TxnID.
                If recordcnt > 0 Then
                    ' The prefix ends with a space. The first appended assignment then reads "Set
                    ' TimeCreated=@TimeCreated", or "Set ,TimeModified=…" when TimeCreated is
                    ' absent. That second form is exactly the text the Replace before the WHERE
                    ' searches for.
                    strSQLcmd = "UPDATE salesorder Set "
                    ' Each statement gets a fresh command, so the Clear on the next line
                    ' starts from an empty collection. Parameters never carry over from the
                    ' previous order's statement.
                    commandAccess = New OleDb.OleDbCommand
                    ' Every block inside this With adds to the new command's Parameters. The
                    ' command gets no connection and no text until the very end of the block, so
                    ' nothing can be sent while the statement is still incomplete.
                    With commandAccess
                        ' The Access OLE DB provider binds parameters by their position, not
                        ' by their name. Each AddWithValue below must therefore run in the
                        ' same order as its placeholder appears in the SET text. When a field
                        ' is added, moved or removed, its parameter and its text must move
                        ' together, or values land in the wrong columns with no error.
                        .Parameters.Clear()

                        ' Only this first assignment has no leading comma, and every later one
                        ' starts with ",". When TimeCreated is empty, the leading comma this
                        ' leaves after "Set" is removed before the WHERE is appended.
                        If itm.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the string with the current culture and
                            ' throws FormatException on text it cannot read. That exception
                            ' ends this order at the Catch below, with nothing written for it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itm.TimeCreated))
                            ' This is the one assignment written without a comma, and the only
                            ' piece allowed to sit directly after "Set ". Adding a second
                            ' comma-less piece elsewhere would join two assignments with no
                            ' separator between them.
                            strSQLcmd = strSQLcmd & "TimeCreated=@TimeCreated"
                        End If

                        ' This column is set only when the source has a value. An empty
                        ' TimeModified leaves the stored one untouched rather than clearing
                        ' it.
                        If itm.TimeModified <> "" Then
                            ' Converted by the same rules as TimeCreated. The parameter is added
                            ' before the text is appended, and both happen inside this If. That
                            ' shared block is what keeps the parameter and its placeholder in
                            ' step.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itm.TimeModified))
                            ' This comma is needed when TimeCreated was written. When TimeCreated
                            ' was absent, it becomes the comma directly after "Set " that the
                            ' later Replace removes.
                            strSQLcmd = strSQLcmd & ",TimeModified=@TimeModified"
                        End If

                        ' A property holding Nothing is treated like an empty string here, because
                        ' VB's string <> compares Nothing as equal to "". Such a field is skipped
                        ' exactly like a blank one. The same holds for every "<> \"\"" test in
                        ' this method.
                        If itm.EditSequence <> "" Then
                            ' EditSequence is passed through as text with no parsing, so any
                            ' non-empty value is accepted and stored unchanged.
                            .Parameters.AddWithValue("@EditSequence", itm.EditSequence)
                            strSQLcmd = strSQLcmd & ",EditSequence=@EditSequence"
                        End If

                        ' Integer.Parse reads with the current culture and accepts surrounding
                        ' blanks and a leading sign. " 57 " stores 57 and "-3" stores -3. "57.0"
                        ' throws FormatException and ends this order at the Catch.
                        If itm.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-digits and on anything outside the
                            ' Int32 range. For example, "2147483648" raises OverflowException,
                            ' and the order is then skipped by the Catch below.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(itm.TxnNumber))
                            ' The column receives the parsed Int32, not the source text, so "0057"
                            ' is stored as 57.
                            strSQLcmd = strSQLcmd & ",TxnNumber=@TxnNumber"
                        End If

                        ' Fields written with an Else branch always appear in the SET list. An
                        ' empty source value therefore stores NULL and clears whatever the row
                        ' held before. Fields without an Else branch, such as TimeModified,
                        ' the dates, the amounts, the flags, SalesRepRef, CurrencyRef,
                        ' CustSalesTaxCodeRef, ExternalGUID and UserData, are left out when
                        ' empty and keep their stored value.
                        If itm.CustomerRef_ListID <> "" Then
                            ' Because of the Else branch, this field always adds exactly one
                            ' parameter and one placeholder. Fields of this kind keep fixed
                            ' relative positions. The optional fields around them shift the
                            ' position of everything that follows.
                            .Parameters.AddWithValue("@CustomerRef_ListID", itm.CustomerRef_ListID)    'until fixed in QBSet_
                        Else
                            ' Convert.DBNull is DBNull.Value. A parameter holding it sends SQL
                            ' NULL, so an empty customer ListID clears the stored one on update.
                            .Parameters.AddWithValue("@CustomerRef_ListID", Convert.DBNull)    'until fixed in QBSet_
                        End If
                        ' Appended after the If/Else because both branches bind a value. If this
                        ' line moved inside one branch, the other branch would bind a parameter
                        ' with no placeholder, and every later value would land one column off.
                        strSQLcmd = strSQLcmd & ",CustomerRef_ListID=@CustomerRef_ListID"     'note: posted to QB as Customer>> THIS NEEDS AN UPDATE!

                        ' The FullName follows the same always-written rule as the ListID. An
                        ' order with no customer reference therefore clears both columns in the
                        ' same statement.
                        If itm.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", itm.CustomerRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomerRef_FullName=@CustomerRef_FullName" 'note: posted to QB as Customer>> THIS NEEDS AN UPDATE!

                        ' The class and template references, RefNumber and both address blocks all
                        ' use the always-written pattern. A value removed at the source is
                        ' therefore removed from the stored row on the next update.
                        If itm.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", itm.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ClassRef_ListID=@ClassRef_ListID"

                        If itm.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itm.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ClassRef_FullName=@ClassRef_FullName"

                        ' The template reference's ListID and FullName are tested separately. One
                        ' can be stored while the other is set to NULL in the same update.
                        If itm.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", itm.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",TemplateRef_ListID=@TemplateRef_ListID"

                        If itm.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", itm.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",TemplateRef_FullName=@TemplateRef_FullName"

                        ' An empty TxnDate leaves the stored date unchanged. The date is not
                        ' cleared.
                        If itm.TxnDate <> "" Then
                            ' Bound as a DateTime. A date-only text such as "2015-03-04" converts
                            ' to midnight of that day, and that full value is what gets stored.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itm.TxnDate))
                            strSQLcmd = strSQLcmd & ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber goes in as text, unchanged. An empty value writes NULL, so the
                        ' stored reference is erased when the source no longer has one.
                        If itm.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", itm.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",RefNumber=@RefNumber"

                        ' This starts the ten bill-to columns: Addr1 to Addr5, City, State,
                        ' PostalCode, Country and Note. Each is written on every update, so the
                        ' stored address mirrors the source, with blanks stored as NULL.
                        If itm.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", itm.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Addr1=@BillAddress_Addr1"

                        If itm.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", itm.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Addr2=@BillAddress_Addr2"

                        If itm.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", itm.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Addr3=@BillAddress_Addr3"

                        If itm.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", itm.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Addr4=@BillAddress_Addr4"

                        If itm.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", itm.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Addr5=@BillAddress_Addr5"

                        If itm.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", itm.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_City=@BillAddress_City"

                        If itm.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", itm.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_State=@BillAddress_State"

                        If itm.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", itm.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        If itm.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", itm.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Country=@BillAddress_Country"

                        ' The note closes the bill-to block. The ship-to block that follows
                        ' repeats the same ten columns in the same order, each with its own
                        ' parameter.
                        If itm.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", itm.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",BillAddress_Note=@BillAddress_Note"

                        ' The ship-to fields mirror the bill-to ones one for one but live in
                        ' separate code. A column added to one block is not added to the other.
                        ' Each needs its own parameter and placeholder pair.
                        If itm.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", itm.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If itm.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", itm.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If itm.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", itm.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If itm.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", itm.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If itm.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", itm.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If itm.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", itm.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_City=@ShipAddress_City"

                        If itm.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", itm.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_State=@ShipAddress_State"

                        If itm.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", itm.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If itm.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", itm.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Country=@ShipAddress_Country"

                        If itm.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", itm.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipAddress_Note=@ShipAddress_Note"

                        ' The purchase order number is written on every update, so a missing value
                        ' clears the stored one rather than keeping it.
                        If itm.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", itm.PONumber)
                        Else
                            .Parameters.AddWithValue("@PONumber", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",PONumber=@PONumber"

                        ' Terms reference, ListID then FullName, both always written. They come
                        ' before DueDate, whose presence varies, so their positions do not depend
                        ' on whether a due date was supplied.
                        If itm.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", itm.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",TermsRef_ListID=@TermsRef_ListID"

                        If itm.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", itm.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",TermsRef_FullName=@TermsRef_FullName"

                        ' Like the other dates in the update, an empty DueDate keeps the
                        ' stored value.
                        If itm.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(itm.DueDate))
                            strSQLcmd = strSQLcmd & ",DueDate=@DueDate"
                        End If

                        ' Written only when present. An empty SalesRepRef leaves the stored
                        ' value as it was, unlike CustomerRef above, which is cleared to NULL.
                        If itm.SalesRepRef_ListID <> "" Then
                            ' The ListID and FullName halves of the sales rep are tested
                            ' separately, so either can change without the other. Each half that
                            ' is present adds one parameter and one assignment.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", itm.SalesRepRef_ListID)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If itm.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", itm.SalesRepRef_FullName)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' FOB is always written, and an empty value stores NULL. Its parameter
                        ' therefore sits at a position that depends only on the optional fields
                        ' before it.
                        If itm.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", itm.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",FOB=@FOB"

                        If itm.ShipDate <> "" Then
                            ' ShipDate is optional. Its parameter and its assignment are added
                            ' together, only when the text is non-empty, so an absent ship date
                            ' leaves the stored one as it was.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(itm.ShipDate))
                            strSQLcmd = strSQLcmd & ",ShipDate=@ShipDate"
                        End If

                        ' Ship method reference, with both halves always written and NULL when
                        ' empty.
                        If itm.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", itm.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"

                        If itm.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", itm.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"

                        ' The amounts from Subtotal through TotalAmountInHomeCurrency are all
                        ' optional in the update. An empty amount keeps the stored number. Nothing
                        ' here writes 0 for a missing value.
                        If itm.Subtotal <> "" Then
                            ' Convert.ToDecimal reads the string with the current culture's
                            ' decimal and group separators. The same text can therefore parse
                            ' to a different value, or fail, on a machine with other regional
                            ' settings.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(itm.Subtotal))
                            strSQLcmd = strSQLcmd & ",Subtotal=@Subtotal"
                        End If

                        ' The item sales tax reference is always written. It sits between Subtotal
                        ' and SalesTaxPercentage, so its parameter position depends on whether
                        ' Subtotal was present.
                        If itm.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", itm.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If itm.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", itm.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        ' The percentage is stored as given, with no scaling: "7.5" binds as 7.5,
                        ' not 0.075.
                        If itm.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(itm.SalesTaxPercentage))
                            strSQLcmd = strSQLcmd & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal binds as Decimal, so "12.40" is stored as 12.40 with no
                        ' floating-point rounding on the way.
                        If itm.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(itm.SalesTaxTotal))
                            strSQLcmd = strSQLcmd & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' Optional like the other amounts. Under a culture whose group separator
                        ' is ",", the text "1,250.00" binds as 1250.00.
                        If itm.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itm.TotalAmount))
                            strSQLcmd = strSQLcmd & ",TotalAmount=@TotalAmount"
                        End If

                        ' Unlike the other references in this SET list, the currency reference
                        ' halves are optional. An empty currency keeps whatever was stored.
                        If itm.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", itm.CurrencyRef_ListID)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If itm.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", itm.CurrencyRef_FullName)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate binds as Decimal, so "1.25" stores 1.25.
                        If itm.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itm.ExchangeRate))
                            strSQLcmd = strSQLcmd & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' TotalAmountInHomeCurrency is optional too. It is not computed here from
                        ' TotalAmount and ExchangeRate, only copied from the source when present.
                        If itm.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(itm.TotalAmountInHomeCurrency))
                            strSQLcmd = strSQLcmd & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If itm.IsManuallyClosed <> "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false",
                            ' ignoring case and surrounding blanks. "1", "0" or "yes" throw
                            ' FormatException, and the order is skipped.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(itm.IsManuallyClosed))
                            strSQLcmd = strSQLcmd & ",IsManuallyClosed=@IsManuallyClosed"
                        End If

                        ' Uses the same true/false parsing as IsManuallyClosed. An empty flag
                        ' leaves the stored flag untouched rather than setting it to false.
                        If itm.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(itm.IsFullyInvoiced))
                            strSQLcmd = strSQLcmd & ",IsFullyInvoiced=@IsFullyInvoiced"
                        End If

                        ' Memo is always written, and NULL when empty. It is the only
                        ' always-written field whose column name needs brackets in the SET text.
                        If itm.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", itm.Memo)
                        Else
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' The placeholder name differs from the column name. Binding goes by
                        ' position, so only where @FooMemo sits in the parameter order
                        ' matters, not what it is called.
                        strSQLcmd = strSQLcmd & ",[Memo]=@FooMemo"               'ACCESS does not like Memo

                        ' Customer message reference, with both halves always written and NULL
                        ' when empty.
                        If itm.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", itm.CustomerMsgRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"

                        If itm.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", itm.CustomerMsgRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"

                        ' The printing, emailing and tax-included flags are optional. Each goes
                        ' through Convert.ToBoolean, so only "true" or "false" text, in any case,
                        ' gets through.
                        If itm.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(itm.IsToBePrinted))
                            strSQLcmd = strSQLcmd & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If itm.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(itm.IsToBeEmailed))
                            strSQLcmd = strSQLcmd & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If itm.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itm.IsTaxIncluded))
                            strSQLcmd = strSQLcmd & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer sales tax code halves are optional, so an empty code keeps
                        ' the stored one.
                        If itm.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", itm.CustSalesTaxCodeRef_ListID)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If itm.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", itm.CustSalesTaxCodeRef_FullName)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is always written as text and cleared to NULL when empty.
                        If itm.Other <> "" Then
                            .Parameters.AddWithValue("@Other", itm.Other)
                        Else
                            .Parameters.AddWithValue("@Other", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",Other=@Other"

                        ' ExternalGUID is passed as the raw string. No GUID parsing takes place,
                        ' so any non-empty text is accepted.
                        If itm.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itm.ExternalGUID)    'until fixed in QBSet_
                            strSQLcmd = strSQLcmd & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' The fifteen custom fields are always in the SET list. Every update
                        ' carries at least 54 assignments. Those are the two halves of the
                        ' customer, class, template, terms, ship method, item sales tax and
                        ' customer message references, plus RefNumber, ten bill-to and ten ship-to
                        ' columns, PONumber, FOB, Memo, Other and these fifteen.
                        If itm.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itm.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' Appended outside the If/Else, so CustomField1 always keeps the same
                        ' position relative to the always-written fields before it.
                        strSQLcmd = strSQLcmd & ",CustomField1=@CustomField1"

                        If itm.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itm.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField2=@CustomField2"

                        If itm.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itm.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField3=@CustomField3"

                        If itm.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itm.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField4=@CustomField4"

                        If itm.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itm.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField5=@CustomField5"

                        If itm.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itm.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField6=@CustomField6"

                        If itm.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itm.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField7=@CustomField7"

                        If itm.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itm.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField8=@CustomField8"

                        If itm.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itm.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField9=@CustomField9"

                        If itm.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itm.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField10=@CustomField10"

                        If itm.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itm.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField11=@CustomField11"

                        If itm.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itm.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField12=@CustomField12"

                        If itm.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itm.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField13=@CustomField13"

                        If itm.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itm.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField14=@CustomField14"

                        If itm.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itm.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strSQLcmd = strSQLcmd & ",CustomField15=@CustomField15"

                        ' UserData is only set when present, so an empty value keeps the
                        ' stored UserData rather than clearing it.
                        If itm.UserData <> "" Then
                            ' UserData is the last optional SET field. Its parameter is the last
                            ' one added before the WHERE's @TxnID.
                            .Parameters.AddWithValue("@UserData", itm.UserData) '    until fixed in QBSet_()
                            strSQLcmd = strSQLcmd & ",UserData=@UserData"
                        End If

                        ' Example: with TimeCreated empty and TimeModified set, the text so far is
                        ' "UPDATE salesorder Set ,TimeModified=@TimeModified,…", and this turns it
                        ' into "UPDATE salesorder Set TimeModified=@TimeModified,…". With
                        ' TimeCreated present, the pattern is not found and the text is unchanged.
                        strSQLcmd = strSQLcmd.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        'filters
                        If itm.TxnID <> "" Then
                            ' The filter is added after every SET parameter because the WHERE
                            ' placeholder is the last one in the text. Under positional
                            ' binding, adding it earlier would shift every value by one
                            ' column.
                            .Parameters.AddWithValue("@TxnID", itm.TxnID)
                            ' With every optional field present, the command holds 81 parameters.
                            ' There are 80 SET assignments, 54 always written and 26 optional, and
                            ' @TxnID comes last.
                            strSQLcmd = strSQLcmd & " WHERE TxnID=@TxnID"
                        End If

                        ' The connection and text are attached only after all parameters and
                        ' text are built. A conversion failure above therefore throws before
                        ' anything is sent to the database.
                        .Connection = oConnAccess
                        ' Text is already the OleDbCommand default. Setting it here only states
                        ' that the statement is plain SQL.
                        .CommandType = Data.CommandType.Text
                        .CommandText = strSQLcmd
                    End With
                    ' The update is sent in one statement. For an order with every field
                    ' present, it reads "UPDATE salesorder Set
                    ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,…,UserData=@UserData
                    ' WHERE TxnID=@TxnID".
                    commandAccess.ExecuteNonQuery()
                    ' Disposing the command does not close oConnAccess, which the next order's
                    ' lookup uses again.
                    commandAccess.Dispose()

                    ' Counted only after the statement succeeds, so orders that fail in the
                    ' Catch are counted neither as updated nor as added.
                    gRowsUpdated += 1
                Else
                    'insert db rec
                    strSQLList = ""
                    ' Both lists are cleared for each order. The INSERT prefix is joined to them
                    ' only after every field has been tested, so the order of the If blocks below
                    ' is the column order.
                    strSQLVals = ""
                    ' The column list, the value list and the Parameters collection are built
                    ' in step and must stay in step. The provider binds by position, so the
                    ' nth parameter fills the nth placeholder in the VALUES list. For an order
                    ' with only TxnID, TimeCreated and Memo set, the text is "INSERT INTO
                    ' salesorder ( TxnID,TimeCreated,[Memo],CustomField1,…,CustomField15 )
                    ' VALUES ( @TxnID,@TimeCreated,@FooMemo,@CustomField1,…,@CustomField15 )".
                    strSQLcmd = "INSERT INTO salesorder ( "
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only column written without a leading comma, so the
                        ' column and value lists are well formed only when TxnID is present.
                        ' Otherwise both lists begin with ",".
                        If itm.TxnID <> "" Then
                            ' When present, TxnID is the first column and the first parameter. It
                            ' is also the value the existence lookup compares on a later run,
                            ' which then takes the UPDATE path for this order.
                            .Parameters.AddWithValue("@TxnID", itm.TxnID)
                            strSQLList = strSQLList & "TxnID"
                            strSQLVals = strSQLVals & "@TxnID"
                        End If

                        ' On insert, empty source values are left out of both lists entirely,
                        ' so the column takes its table default or NULL. The exception is
                        ' CustomField1 to CustomField15, which are always listed.
                        If itm.TimeCreated <> "" Then
                            ' Here TimeCreated is optional and led by a comma, unlike in the
                            ' update, where it opens the SET list without one.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itm.TimeCreated))
                            strSQLList = strSQLList & ",TimeCreated"
                            strSQLVals = strSQLVals & ",@TimeCreated"
                        End If

                        If itm.TimeModified <> "" Then
                            ' An empty TimeModified leaves the column out, so the table's default
                            ' or NULL applies to the new row.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itm.TimeModified))
                            strSQLList = strSQLList & ",TimeModified"
                            strSQLVals = strSQLVals & ",@TimeModified"
                        End If

                        If itm.EditSequence <> "" Then
                            ' EditSequence is inserted as the received text, with no parsing.
                            .Parameters.AddWithValue("@EditSequence", itm.EditSequence)
                            strSQLList = strSQLList & ",EditSequence"
                            strSQLVals = strSQLVals & ",@EditSequence"
                        End If

                        If itm.TxnNumber <> "" Then
                            ' Same Integer.Parse rules as in the update: " 42 " becomes 42, while
                            ' "4.2" throws and the order is skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(itm.TxnNumber))
                            strSQLList = strSQLList & ",TxnNumber"
                            strSQLVals = strSQLVals & ",@TxnNumber"
                        End If

                        If itm.CustomerRef_ListID <> "" Then
                            ' On insert, a missing customer reference is left out of both lists,
                            ' whereas the update binds NULL for it. Either way the column ends up
                            ' without a value unless the table defines a default.
                            .Parameters.AddWithValue("@CustomerRef_ListID", itm.CustomerRef_ListID)
                            strSQLList = strSQLList & ",CustomerRef_ListID"
                            strSQLVals = strSQLVals & ",@CustomerRef_ListID"
                        End If

                        If itm.CustomerRef_FullName <> "" Then
                            ' Tested separately from the ListID, so either half of the customer
                            ' reference may be inserted alone.
                            .Parameters.AddWithValue("@CustomerRef_FullName", itm.CustomerRef_FullName)
                            strSQLList = strSQLList & ",CustomerRef_FullName"
                            strSQLVals = strSQLVals & ",@CustomerRef_FullName"
                        End If

                        If itm.ClassRef_ListID <> "" Then
                            ' Each half of the class reference that is present adds one column,
                            ' one placeholder and one parameter, all inside this If.
                            .Parameters.AddWithValue("@ClassRef_ListID", itm.ClassRef_ListID)
                            strSQLList = strSQLList & ",ClassRef_ListID"
                            strSQLVals = strSQLVals & ",@ClassRef_ListID"
                        End If

                        If itm.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", itm.ClassRef_FullName)
                            strSQLList = strSQLList & ",ClassRef_FullName"
                            strSQLVals = strSQLVals & ",@ClassRef_FullName"
                        End If

                        If itm.TemplateRef_ListID <> "" Then
                            ' The template reference follows the same rule: a half is listed only
                            ' when it is present.
                            .Parameters.AddWithValue("@TemplateRef_ListID", itm.TemplateRef_ListID)
                            strSQLList = strSQLList & ",TemplateRef_ListID"
                            strSQLVals = strSQLVals & ",@TemplateRef_ListID"
                        End If

                        If itm.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", itm.TemplateRef_FullName)
                            strSQLList = strSQLList & ",TemplateRef_FullName"
                            strSQLVals = strSQLVals & ",@TemplateRef_FullName"
                        End If

                        If itm.TxnDate <> "" Then
                            ' Same date conversion as in the update. The column is omitted when
                            ' the text is empty.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itm.TxnDate))
                            strSQLList = strSQLList & ",TxnDate"
                            strSQLVals = strSQLVals & ",@TxnDate"
                        End If

                        If itm.RefNumber <> "" Then
                            ' RefNumber is inserted as text when present. An empty one leaves the
                            ' column out.
                            .Parameters.AddWithValue("@RefNumber", itm.RefNumber)
                            strSQLList = strSQLList & ",RefNumber"
                            strSQLVals = strSQLVals & ",@RefNumber"
                        End If

                        If itm.BillAddress_Addr1 <> "" Then
                            ' Bill-to lines are listed only when non-empty. An address with only
                            ' Addr1 and City yields ",BillAddress_Addr1,BillAddress_City" in the
                            ' column list and ",@BillAddress_Addr1,@BillAddress_City" in the value
                            ' list.
                            .Parameters.AddWithValue("@BillAddress_Addr1", itm.BillAddress_Addr1)
                            strSQLList = strSQLList & ",BillAddress_Addr1"
                            strSQLVals = strSQLVals & ",@BillAddress_Addr1"
                        End If

                        If itm.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", itm.BillAddress_Addr2)
                            strSQLList = strSQLList & ",BillAddress_Addr2"
                            strSQLVals = strSQLVals & ",@BillAddress_Addr2"
                        End If

                        If itm.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", itm.BillAddress_Addr3)
                            strSQLList = strSQLList & ",BillAddress_Addr3"
                            strSQLVals = strSQLVals & ",@BillAddress_Addr3"
                        End If

                        If itm.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", itm.BillAddress_Addr4)
                            strSQLList = strSQLList & ",BillAddress_Addr4"
                            strSQLVals = strSQLVals & ",@BillAddress_Addr4"
                        End If

                        If itm.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", itm.BillAddress_Addr5)
                            strSQLList = strSQLList & ",BillAddress_Addr5"
                            strSQLVals = strSQLVals & ",@BillAddress_Addr5"
                        End If

                        If itm.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", itm.BillAddress_City)
                            strSQLList = strSQLList & ",BillAddress_City"
                            strSQLVals = strSQLVals & ",@BillAddress_City"
                        End If

                        If itm.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", itm.BillAddress_State)
                            strSQLList = strSQLList & ",BillAddress_State"
                            strSQLVals = strSQLVals & ",@BillAddress_State"
                        End If

                        If itm.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", itm.BillAddress_PostalCode)
                            strSQLList = strSQLList & ",BillAddress_PostalCode"
                            strSQLVals = strSQLVals & ",@BillAddress_PostalCode"
                        End If

                        If itm.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", itm.BillAddress_Country)
                            strSQLList = strSQLList & ",BillAddress_Country"
                            strSQLVals = strSQLVals & ",@BillAddress_Country"
                        End If

                        If itm.BillAddress_Note <> "" Then
                            ' The bill-to note is the last of the ten bill-to columns. The ship-to
                            ' block after it follows the same order.
                            .Parameters.AddWithValue("@BillAddress_Note", itm.BillAddress_Note)
                            strSQLList = strSQLList & ",BillAddress_Note"
                            strSQLVals = strSQLVals & ",@BillAddress_Note"
                        End If

                        If itm.ShipAddress_Addr1 <> "" Then
                            ' The ship-to block uses the same ten columns and the same rule as
                            ' bill-to. Each non-empty line adds a column, a placeholder and a
                            ' parameter.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", itm.ShipAddress_Addr1)
                            strSQLList = strSQLList & ",ShipAddress_Addr1"
                            strSQLVals = strSQLVals & ",@ShipAddress_Addr1"
                        End If

                        If itm.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", itm.ShipAddress_Addr2)
                            strSQLList = strSQLList & ",ShipAddress_Addr2"
                            strSQLVals = strSQLVals & ",@ShipAddress_Addr2"
                        End If

                        If itm.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", itm.ShipAddress_Addr3)
                            strSQLList = strSQLList & ",ShipAddress_Addr3"
                            strSQLVals = strSQLVals & ",@ShipAddress_Addr3"
                        End If

                        If itm.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", itm.ShipAddress_Addr4)
                            strSQLList = strSQLList & ",ShipAddress_Addr4"
                            strSQLVals = strSQLVals & ",@ShipAddress_Addr4"
                        End If

                        If itm.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", itm.ShipAddress_Addr5)
                            strSQLList = strSQLList & ",ShipAddress_Addr5"
                            strSQLVals = strSQLVals & ",@ShipAddress_Addr5"
                        End If

                        If itm.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", itm.ShipAddress_City)
                            strSQLList = strSQLList & ",ShipAddress_City"
                            strSQLVals = strSQLVals & ",@ShipAddress_City"
                        End If

                        If itm.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", itm.ShipAddress_State)
                            strSQLList = strSQLList & ",ShipAddress_State"
                            strSQLVals = strSQLVals & ",@ShipAddress_State"
                        End If

                        If itm.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", itm.ShipAddress_PostalCode)
                            strSQLList = strSQLList & ",ShipAddress_PostalCode"
                            strSQLVals = strSQLVals & ",@ShipAddress_PostalCode"
                        End If

                        If itm.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", itm.ShipAddress_Country)
                            strSQLList = strSQLList & ",ShipAddress_Country"
                            strSQLVals = strSQLVals & ",@ShipAddress_Country"
                        End If

                        If itm.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", itm.ShipAddress_Note)
                            strSQLList = strSQLList & ",ShipAddress_Note"
                            strSQLVals = strSQLVals & ",@ShipAddress_Note"
                        End If

                        If itm.PONumber <> "" Then
                            ' The purchase order number is listed only when present. On insert, an
                            ' empty one is omitted rather than stored as NULL.
                            .Parameters.AddWithValue("@PONumber", itm.PONumber)
                            strSQLList = strSQLList & ",PONumber"
                            strSQLVals = strSQLVals & ",@PONumber"
                        End If

                        If itm.TermsRef_ListID <> "" Then
                            ' The terms reference halves are each listed only when present.
                            .Parameters.AddWithValue("@TermsRef_ListID", itm.TermsRef_ListID)
                            strSQLList = strSQLList & ",TermsRef_ListID"
                            strSQLVals = strSQLVals & ",@TermsRef_ListID"
                        End If

                        If itm.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", itm.TermsRef_FullName)
                            strSQLList = strSQLList & ",TermsRef_FullName"
                            strSQLVals = strSQLVals & ",@TermsRef_FullName"
                        End If

                        If itm.DueDate <> "" Then
                            ' The due date is converted like the other dates and omitted when
                            ' empty.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(itm.DueDate))
                            strSQLList = strSQLList & ",DueDate"
                            strSQLVals = strSQLVals & ",@DueDate"
                        End If

                        If itm.SalesRepRef_ListID <> "" Then
                            ' The sales rep ListID is inserted when present, independently of its
                            ' FullName.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", itm.SalesRepRef_ListID)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",SalesRepRef_ListID"
                            strSQLVals = strSQLVals & ",@SalesRepRef_ListID"
                        End If

                        If itm.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", itm.SalesRepRef_FullName)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",SalesRepRef_FullName"
                            strSQLVals = strSQLVals & ",@SalesRepRef_FullName"
                        End If

                        If itm.FOB <> "" Then
                            ' On insert FOB is optional, unlike in the update, where it is always
                            ' written.
                            .Parameters.AddWithValue("@FOB", itm.FOB)
                            strSQLList = strSQLList & ",FOB"
                            strSQLVals = strSQLVals & ",@FOB"
                        End If

                        If itm.ShipDate <> "" Then
                            ' The ship date is converted with the current culture and omitted when
                            ' empty.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(itm.ShipDate))
                            strSQLList = strSQLList & ",ShipDate"
                            strSQLVals = strSQLVals & ",@ShipDate"
                        End If

                        If itm.ShipMethodRef_ListID <> "" Then
                            ' The ship method reference halves are each listed only when present.
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", itm.ShipMethodRef_ListID)
                            strSQLList = strSQLList & ",ShipMethodRef_ListID"
                            strSQLVals = strSQLVals & ",@ShipMethodRef_ListID"
                        End If

                        If itm.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", itm.ShipMethodRef_FullName)
                            strSQLList = strSQLList & ",ShipMethodRef_FullName"
                            strSQLVals = strSQLVals & ",@ShipMethodRef_FullName"
                        End If

                        If itm.Subtotal <> "" Then
                            ' "199.99" binds as Decimal 199.99.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(itm.Subtotal))
                            strSQLList = strSQLList & ",Subtotal"
                            strSQLVals = strSQLVals & ",@Subtotal"
                        End If

                        If itm.ItemSalesTaxRef_ListID <> "" Then
                            ' The item sales tax reference halves are each listed only when
                            ' present.
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", itm.ItemSalesTaxRef_ListID)
                            strSQLList = strSQLList & ",ItemSalesTaxRef_ListID"
                            strSQLVals = strSQLVals & ",@ItemSalesTaxRef_ListID"
                        End If

                        If itm.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", itm.ItemSalesTaxRef_FullName)
                            strSQLList = strSQLList & ",ItemSalesTaxRef_FullName"
                            strSQLVals = strSQLVals & ",@ItemSalesTaxRef_FullName"
                        End If

                        If itm.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as given, so "8.25" is stored as 8.25.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(itm.SalesTaxPercentage))
                            strSQLList = strSQLList & ",SalesTaxPercentage"
                            strSQLVals = strSQLVals & ",@SalesTaxPercentage"
                        End If

                        If itm.SalesTaxTotal <> "" Then
                            ' SalesTaxTotal binds as Decimal when present.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(itm.SalesTaxTotal))
                            strSQLList = strSQLList & ",SalesTaxTotal"
                            strSQLVals = strSQLVals & ",@SalesTaxTotal"
                        End If

                        If itm.TotalAmount <> "" Then
                            ' TotalAmount binds as Decimal when present, parsed with the current
                            ' culture's separators.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itm.TotalAmount))
                            strSQLList = strSQLList & ",TotalAmount"
                            strSQLVals = strSQLVals & ",@TotalAmount"
                        End If

                        If itm.CurrencyRef_ListID <> "" Then
                            ' The currency reference halves are each listed only when present.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", itm.CurrencyRef_ListID)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",CurrencyRef_ListID"
                            strSQLVals = strSQLVals & ",@CurrencyRef_ListID"
                        End If

                        If itm.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", itm.CurrencyRef_FullName)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",CurrencyRef_FullName"
                            strSQLVals = strSQLVals & ",@CurrencyRef_FullName"
                        End If

                        If itm.ExchangeRate <> "" Then
                            ' ExchangeRate binds as Decimal when present.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itm.ExchangeRate))
                            strSQLList = strSQLList & ",ExchangeRate"
                            strSQLVals = strSQLVals & ",@ExchangeRate"
                        End If

                        If itm.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is copied from the source when present, not
                            ' calculated here.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(itm.TotalAmountInHomeCurrency))
                            strSQLList = strSQLList & ",TotalAmountInHomeCurrency"
                            strSQLVals = strSQLVals & ",@TotalAmountInHomeCurrency"
                        End If

                        If itm.IsManuallyClosed <> "" Then
                            ' Accepts "True", "false" or " TRUE " and binds a Boolean. Any other
                            ' text throws and skips the order.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(itm.IsManuallyClosed))
                            strSQLList = strSQLList & ",IsManuallyClosed"
                            strSQLVals = strSQLVals & ",@IsManuallyClosed"
                        End If

                        If itm.IsFullyInvoiced <> "" Then
                            ' IsFullyInvoiced uses the same Boolean parsing and is omitted when
                            ' empty.
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(itm.IsFullyInvoiced))
                            strSQLList = strSQLList & ",IsFullyInvoiced"
                            strSQLVals = strSQLVals & ",@IsFullyInvoiced"
                        End If

                        If itm.Memo <> "" Then
                            ' The memo is bound under @FooMemo, the same name the update uses.
                            .Parameters.AddWithValue("@FooMemo", itm.Memo)
                            ' The bracketed column and the @FooMemo parameter are appended
                            ' together. Keeping them in the same If block is what holds the
                            ' column and value lists aligned.
                            strSQLList = strSQLList & ",[Memo]"                   'ACCESS does not like Memo
                            strSQLVals = strSQLVals & ",@FooMemo"
                        End If

                        If itm.CustomerMsgRef_ListID <> "" Then
                            ' The customer message reference halves are each listed only when
                            ' present.
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", itm.CustomerMsgRef_ListID)
                            strSQLList = strSQLList & ",CustomerMsgRef_ListID"
                            strSQLVals = strSQLVals & ",@CustomerMsgRef_ListID"
                        End If

                        If itm.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", itm.CustomerMsgRef_FullName)
                            strSQLList = strSQLList & ",CustomerMsgRef_FullName"
                            strSQLVals = strSQLVals & ",@CustomerMsgRef_FullName"
                        End If

                        If itm.IsToBePrinted <> "" Then
                            ' IsToBePrinted is parsed as a Boolean and listed only when present.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(itm.IsToBePrinted))
                            strSQLList = strSQLList & ",IsToBePrinted"
                            strSQLVals = strSQLVals & ",@IsToBePrinted"
                        End If

                        If itm.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(itm.IsToBeEmailed))
                            strSQLList = strSQLList & ",IsToBeEmailed"
                            strSQLVals = strSQLVals & ",@IsToBeEmailed"
                        End If

                        If itm.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded is parsed as a Boolean and listed only when present.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itm.IsTaxIncluded))
                            strSQLList = strSQLList & ",IsTaxIncluded"
                            strSQLVals = strSQLVals & ",@IsTaxIncluded"
                        End If

                        If itm.CustSalesTaxCodeRef_ListID <> "" Then
                            ' The customer sales tax code halves are each listed only when
                            ' present.
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", itm.CustSalesTaxCodeRef_ListID)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",CustSalesTaxCodeRef_ListID"
                            strSQLVals = strSQLVals & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If itm.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", itm.CustSalesTaxCodeRef_FullName)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",CustSalesTaxCodeRef_FullName"
                            strSQLVals = strSQLVals & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If itm.Other <> "" Then
                            ' Other is inserted as text when present.
                            .Parameters.AddWithValue("@Other", itm.Other)
                            strSQLList = strSQLList & ",Other"
                            strSQLVals = strSQLVals & ",@Other"
                        End If

                        If itm.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as the raw string when present.
                            .Parameters.AddWithValue("@ExternalGUID", itm.ExternalGUID)    'until fixed in QBSet_
                            strSQLList = strSQLList & ",ExternalGUID"
                            strSQLVals = strSQLVals & ",@ExternalGUID"
                        End If

                        ' The custom fields are always listed and get an explicit DBNull when
                        ' empty. Each insert therefore carries at least fifteen parameters
                        ' beyond the optional ones, and their order here fixes their position
                        ' in the VALUES list.
                        If itm.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", itm.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' Appended outside the If/Else, so every insert lists CustomField1 to
                        ' CustomField15 as fifteen consecutive columns. They come after
                        ' ExternalGUID, or after whichever optional field came last.
                        strSQLList = strSQLList & ",CustomField1"
                        strSQLVals = strSQLVals & ",@CustomField1"

                        If itm.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", itm.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField2"
                        strSQLVals = strSQLVals & ",@CustomField2"

                        If itm.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", itm.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField3"
                        strSQLVals = strSQLVals & ",@CustomField3"

                        If itm.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", itm.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField4"
                        strSQLVals = strSQLVals & ",@CustomField4"

                        If itm.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", itm.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField5"
                        strSQLVals = strSQLVals & ",@CustomField5"

                        If itm.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", itm.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField6"
                        strSQLVals = strSQLVals & ",@CustomField6"

                        If itm.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", itm.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField7"
                        strSQLVals = strSQLVals & ",@CustomField7"

                        If itm.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", itm.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField8"
                        strSQLVals = strSQLVals & ",@CustomField8"

                        If itm.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", itm.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField9"
                        strSQLVals = strSQLVals & ",@CustomField9"

                        If itm.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", itm.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField10"
                        strSQLVals = strSQLVals & ",@CustomField10"

                        If itm.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", itm.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField11"
                        strSQLVals = strSQLVals & ",@CustomField11"

                        If itm.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", itm.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField12"
                        strSQLVals = strSQLVals & ",@CustomField12"

                        If itm.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", itm.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField13"
                        strSQLVals = strSQLVals & ",@CustomField13"

                        If itm.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", itm.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField14"
                        strSQLVals = strSQLVals & ",@CustomField14"

                        If itm.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", itm.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strSQLList = strSQLList & ",CustomField15"
                        strSQLVals = strSQLVals & ",@CustomField15"

                        ' UserData is listed only when present. An empty value leaves the
                        ' column at its default.
                        If itm.UserData <> "" Then
                            ' When present, UserData is the last column and the last parameter of
                            ' the insert.
                            .Parameters.AddWithValue("@UserData", itm.UserData) ' until fixed in QBSet_()
                            strSQLList = strSQLList & ",UserData"
                            strSQLVals = strSQLVals & ",@UserData"
                        End If

                        'finish sql statement
                        strSQLcmd = strSQLcmd & strSQLList & " ) " & "VALUES ( " & strSQLVals & " )"

                        ' The finished text joins both lists. Its shape matches the example
                        ' above the INSERT prefix, with one parameter per listed column in the
                        ' same order.
                        .Connection = oConnAccess
                        .CommandType = Data.CommandType.Text
                        .CommandText = strSQLcmd
                    End With

                    ' Sends the insert. If the provider rejects it, the OleDbException goes to the
                    ' Catch and gRowsAdded is not advanced.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the insert succeeds. Together with gRowsUpdated, this
                    ' drives the progress figure raised next.
                    gRowsAdded += 1
                End If
                ' Reports the running total of written orders against gtotalRecord. Orders
                ' that failed do not advance it, so the figure can end below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                'populate child tables for salesorder
                'linkedTxn
                linkedtxncnt += itm.linkedTxnList.Count
                ' Summed inside the Try after the write, so only orders that got this far add to
                ' the totals reported in the child passes.
                salesorderlinerettxncnt += itm.salesOrderLineRetList.Count
                salesorderlinegroupretcnt += itm.salesOrderLineGroupRetList.Count

            Catch ex As Exception
                ' The logged text is the statement as far as it had been built when the
                ' exception was thrown. If a conversion fails mid-build, the last column named
                ' in the log is the one before the failing field. The order is skipped, the
                ' added and updated counters are not advanced, and the loop moves on to the
                ' next order.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & itm.TxnID & ". " & strSQLcmd & " " & ex.Message, gMyName, False)
                ' Besides the log entry, the failure is reported through NewError with the
                ' exception message only. The partly built SQL appears only in the log.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        'CHILDREN  ===============================================================================================================================================================================
        If gSupportSubTablesPopulate Then
            'linkedtxnret
            For Each itm In _salesOrderList
                ' Orders with no linked transactions are skipped entirely. No delete runs for
                ' them, so rows already stored for such an order are left as they are.
                If itm.linkedTxnList.Count > 0 Then
                    ' This Try wraps the delete and every insert for one order. Any exception ends
                    ' that order's linked transactions at once.
                    Try
                        'cancel requested
                        If gCancel Then
                            ' Cancelling here stops this pass and the passes after it. Orders
                            ' already handled in earlier passes keep their rows.
                            RaiseEvent CancelEvent()
                            ' Leaves the method without raising ChildTableEvent(""), so listeners
                            ' get CancelEvent as the last signal.
                            Exit Sub
                        End If

                        ' Existing child rows for this order are removed before any inserts,
                        ' so a repeated run replaces the lines rather than doubling them. The
                        ' delete must stay ahead of the inner loop.
                        DeleteChildRecordFromDB("linkedtxnret", itm.TxnID)                        'always delete child records first
                        ' Announces the child table being written, so listeners can show it
                        ' alongside the per-row progress raised in the loop. The matching
                        ' empty call after the loop marks the end.
                        RaiseEvent ChildTableEvent("LinkedTxn")
                        ' Raised once for each order that has linked transactions, right after the
                        ' table name is announced.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Restarts for every order, while the total passed with it covers all
                        ' orders. The event reports this order's position against the
                        ' batch-wide count.
                        Dim childRecordCnt As Long = 0
                        ' Linked transactions are written in list order, with one command each.
                        For Each CRitem In itm.linkedTxnList
                            childRecordCnt += 1
                            ' For an order with 3 linked transactions in a batch of 10, listeners
                            ' see 1 of 10, 2 of 10 and 3 of 10. The next order starts again at 1
                            ' of 10.
                            RaiseEvent ChildRecordEvent(childRecordCnt, linkedtxncnt)
                            strSQLList = ""
                            strSQLVals = ""
                            ' The prefix and both lists are reset for every row, so no column from
                            ' the previous row carries over.
                            strSQLcmd = "INSERT INTO linkedtxnret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnID is the only column written without a leading comma in
                                ' this statement. Both lists are well formed only when it is
                                ' present.
                                If CRitem.TxnID <> "" Then
                                    ' This is the linked row's own TxnID, taken from the list
                                    ' item. The tie to the sales order is carried by PARENT_IDKEY
                                    ' further down.
                                    .Parameters.AddWithValue("@TxnID", CRitem.TxnID)
                                    strSQLList = strSQLList & "TxnID"
                                    strSQLVals = strSQLVals & "@TxnID"
                                End If

                                If CRitem.TxnType <> "" Then
                                    ' TxnType is inserted as text when present.
                                    .Parameters.AddWithValue("@TxnType", CRitem.TxnType)
                                    strSQLList = strSQLList & ",TxnType"
                                    strSQLVals = strSQLVals & ",@TxnType"
                                End If

                                ' Parsed with the current culture. A date that cannot be read
                                ' throws, and this order's remaining linked transactions are
                                ' not written.
                                If CRitem.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(CRitem.TxnDate))
                                    strSQLList = strSQLList & ",TxnDate"
                                    strSQLVals = strSQLVals & ",@TxnDate"
                                End If

                                If CRitem.RefNumber <> "" Then
                                    ' The linked transaction's RefNumber is inserted as text when
                                    ' present.
                                    .Parameters.AddWithValue("@RefNumber", CRitem.RefNumber)
                                    strSQLList = strSQLList & ",RefNumber"
                                    strSQLVals = strSQLVals & ",@RefNumber"
                                End If

                                If CRitem.LinkType <> "" Then
                                    ' LinkType is inserted as text when present.
                                    .Parameters.AddWithValue("@LinkType", CRitem.LinkType)
                                    strSQLList = strSQLList & ",LinkType"
                                    strSQLVals = strSQLVals & ",@LinkType"
                                End If

                                ' Parsed with the current culture. An amount that does not
                                ' parse ends this order's linked transactions at the Catch
                                ' below.
                                If CRitem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(CRitem.Amount))
                                    strSQLList = strSQLList & ",Amount"
                                    strSQLVals = strSQLVals & ",@Amount"
                                End If

                                ' PARENT_IDKEY is written only when set, and it ties the row
                                ' to its order. The delete above is keyed on the order's
                                ' TxnID.
                                If CRitem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", CRitem.PARENT_IDKEY)
                                    strSQLList = strSQLList & ",PARENT_IDKEY"
                                    strSQLVals = strSQLVals & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number, and the column is
                                ' then omitted. Any other value is sent as its text form.
                                If CRitem.SeqNum <> -1 Then
                                    ' Bound as its text form, for example 0 as "0" and 12 as "12".
                                    ' The parameter is a String even though SeqNum is compared as
                                    ' a number.
                                    .Parameters.AddWithValue("@SeqNum", CRitem.SeqNum.ToString)
                                    strSQLList = strSQLList & ",SeqNum"
                                    strSQLVals = strSQLVals & ",@SeqNum"
                                End If

                                'finish insert sql statement
                                strSQLcmd = strSQLcmd & strSQLList & " ) " & "VALUES ( " & strSQLVals & " )"

                                ' The connection and text are set only after the lists are
                                ' complete, as in the parent pass.
                                .Connection = oConnAccess
                                .CommandType = Data.CommandType.Text
                                .CommandText = strSQLcmd
                            End With

                            ' No transaction is set on these commands, and each insert takes
                            ' effect on its own. If one line fails, the lines inserted before
                            ' it stay in the table, and the Catch moves on to the next order.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        ' An empty table name signals that this order's linked transactions
                        ' are finished.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The Catch is per order. One failing order stops only its own
                        ' remaining children, and later orders in this pass still run.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & itm.TxnID & ". " & strSQLcmd & " " & ex.Message, gMyName, False)
                        ' The failure is also reported through NewError. Linked transactions of
                        ' later orders are still written.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            'salesorderlineret
            For Each itm In _salesOrderList
                ' Same skip rule as the linked pass: the delete below runs only for orders that
                ' have at least one plain line.
                If itm.salesOrderLineRetList.Count > 0 Then
                    ' One Try per order covers the delete, every line insert and the closing
                    ' event.
                    Try
                        'cancel requested
                        If gCancel Then
                            ' A cancel here also skips the line group pass below, because Exit
                            ' Sub leaves the whole method.
                            RaiseEvent CancelEvent()
                            ' Returning here raises no end marker for this pass, and the group
                            ' pass never starts.
                            Exit Sub
                        End If

                        ' Passes the table name and the order's TxnID, the same call shape used
                        ' for each child table in this method.
                        DeleteChildRecordFromDB("salesorderlineret", itm.TxnID)                        'always delete child records first
                        RaiseEvent ChildTableEvent("SalesOrderLineRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        ' Starts at 0 for each order and counts only this order's lines.
                        Dim childRecordCnt As Long = 0
                        ' Each line becomes one INSERT. For a line with TxnLineID, ItemRef and
                        ' Quantity set, the text reads "INSERT INTO salesorderlineret (
                        ' TxnLineID,ItemRef_ListID,…,Quantity,…,CustomField1,…,CustomField15 )
                        ' VALUES ( … )".
                        For Each CRitem In itm.salesOrderLineRetList
                            childRecordCnt += 1
                            ' The total is salesorderlinerettxncnt, summed in the parent pass.
                            RaiseEvent ChildRecordEvent(childRecordCnt, salesorderlinerettxncnt)
                            strSQLList = ""
                            strSQLVals = ""
                            strSQLcmd = "INSERT INTO salesorderlineret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma. A line with an
                                ' empty TxnLineID produces lists that begin with ",".
                                If CRitem.TxnLineID <> "" Then
                                    ' TxnLineID, when present, is the first column and the first
                                    ' parameter of the line insert.
                                    .Parameters.AddWithValue("@TxnLineID", CRitem.TxnLineID)
                                    strSQLList = strSQLList & "TxnLineID"
                                    strSQLVals = strSQLVals & "@TxnLineID"
                                End If

                                If CRitem.ItemRef_ListID <> "" Then
                                    ' The item reference halves are each listed only when present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", CRitem.ItemRef_ListID)
                                    strSQLList = strSQLList & ",ItemRef_ListID"
                                    strSQLVals = strSQLVals & ",@ItemRef_ListID"
                                End If

                                If CRitem.ItemRef_FullName <> "" Then
                                    ' ItemRef_FullName is inserted as text, independently of the
                                    ' ListID.
                                    .Parameters.AddWithValue("@ItemRef_FullName", CRitem.ItemRef_FullName)
                                    strSQLList = strSQLList & ",ItemRef_FullName"
                                    strSQLVals = strSQLVals & ",@ItemRef_FullName"
                                End If

                                If CRitem.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", CRitem.Desc)
                                    ' Bracketed because Desc is also an SQL keyword. The
                                    ' parameter name @FooDesc does not have to match, since
                                    ' values are bound by position.
                                    strSQLList = strSQLList & ",[Desc]"                 'difference from other SDKFooService.Desc() ACCESS does not like Desc
                                    strSQLVals = strSQLVals & ",@FooDesc"
                                End If

                                If CRitem.Quantity <> "" Then
                                    ' "2" binds as 2 and "0.5" as 0.5. A quantity is never rounded
                                    ' to a whole number here.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(CRitem.Quantity))
                                    strSQLList = strSQLList & ",Quantity"
                                    strSQLVals = strSQLVals & ",@Quantity"
                                End If

                                If CRitem.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is inserted as text when present.
                                    .Parameters.AddWithValue("@UnitOfMeasure", CRitem.UnitOfMeasure)
                                    strSQLList = strSQLList & ",UnitOfMeasure"
                                    strSQLVals = strSQLVals & ",@UnitOfMeasure"
                                End If

                                If CRitem.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit-of-measure set reference halves are each
                                    ' listed only when present.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", CRitem.OverrideUOMSetRef_ListID)
                                    strSQLList = strSQLList & ",OverrideUOMSetRef_ListID"
                                    strSQLVals = strSQLVals & ",@OverrideUOMSetRef_ListID"
                                End If

                                If CRitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", CRitem.OverrideUOMSetRef_FullName)
                                    strSQLList = strSQLList & ",OverrideUOMSetRef_FullName"
                                    strSQLVals = strSQLVals & ",@OverrideUOMSetRef_FullName"
                                End If

                                If CRitem.Rate <> "" Then
                                    ' Rate binds as Decimal. Rate and RatePercent are each listed
                                    ' only when present, so a line can store either, both or
                                    ' neither.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(CRitem.Rate))
                                    strSQLList = strSQLList & ",Rate"
                                    strSQLVals = strSQLVals & ",@Rate"
                                End If

                                If CRitem.RatePercent <> "" Then
                                    ' "10" stores 10, not 0.10. No scaling is applied.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(CRitem.RatePercent))
                                    strSQLList = strSQLList & ",RatePercent"
                                    strSQLVals = strSQLVals & ",@RatePercent"
                                End If

                                If CRitem.ClassRef_ListID <> "" Then
                                    ' The line's class reference halves are each listed only when
                                    ' present.
                                    .Parameters.AddWithValue("@ClassRef_ListID", CRitem.ClassRef_ListID)
                                    strSQLList = strSQLList & ",ClassRef_ListID"
                                    strSQLVals = strSQLVals & ",@ClassRef_ListID"
                                End If

                                If CRitem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", CRitem.ClassRef_FullName)
                                    strSQLList = strSQLList & ",ClassRef_FullName"
                                    strSQLVals = strSQLVals & ",@ClassRef_FullName"
                                End If

                                If CRitem.Amount <> "" Then
                                    ' The line Amount binds as Decimal, parsed with the current
                                    ' culture.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(CRitem.Amount))
                                    strSQLList = strSQLList & ",Amount"
                                    strSQLVals = strSQLVals & ",@Amount"
                                End If

                                If CRitem.InvSiteRef_ListID <> "" Then
                                    ' The inventory site reference halves are each listed only
                                    ' when present.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", CRitem.InvSiteRef_ListID)
                                    strSQLList = strSQLList & ",InvSiteRef_ListID"
                                    strSQLVals = strSQLVals & ",@InvSiteRef_ListID"
                                End If

                                If CRitem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", CRitem.InvSiteRef_FullName)
                                    strSQLList = strSQLList & ",InvSiteRef_FullName"
                                    strSQLVals = strSQLVals & ",@InvSiteRef_FullName"
                                End If

                                If CRitem.InvSiteLocRef_ListID <> "" Then
                                    ' The inventory site location reference halves are each listed
                                    ' only when present.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", CRitem.InvSiteLocRef_ListID)
                                    strSQLList = strSQLList & ",InvSiteLocRef_ListID"
                                    strSQLVals = strSQLVals & ",@InvSiteLocRef_ListID"
                                End If

                                If CRitem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", CRitem.InvSiteLocRef_FullName)
                                    strSQLList = strSQLList & ",InvSiteLocRef_FullName"
                                    strSQLVals = strSQLVals & ",@InvSiteLocRef_FullName"
                                End If

                                If CRitem.SerialNumber <> "" Then
                                    ' SerialNumber is inserted as text when present.
                                    .Parameters.AddWithValue("@SerialNumber", CRitem.SerialNumber)
                                    strSQLList = strSQLList & ",SerialNumber"
                                    strSQLVals = strSQLVals & ",@SerialNumber"
                                End If

                                If CRitem.LotNumber <> "" Then
                                    ' LotNumber is inserted as text when present.
                                    .Parameters.AddWithValue("@LotNumber", CRitem.LotNumber)
                                    strSQLList = strSQLList & ",LotNumber"
                                    strSQLVals = strSQLVals & ",@LotNumber"
                                End If

                                If CRitem.SalesTaxCodeRef_ListID <> "" Then
                                    ' The sales tax code reference halves are each listed only
                                    ' when present.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", CRitem.SalesTaxCodeRef_ListID)
                                    strSQLList = strSQLList & ",SalesTaxCodeRef_ListID"
                                    strSQLVals = strSQLVals & ",@SalesTaxCodeRef_ListID"
                                End If

                                If CRitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", CRitem.SalesTaxCodeRef_FullName)
                                    strSQLList = strSQLList & ",SalesTaxCodeRef_FullName"
                                    strSQLVals = strSQLVals & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' Invoiced is parsed as Decimal like the other amounts. Text
                                ' that does not parse ends this order's lines at the Catch
                                ' below.
                                If CRitem.Invoiced <> "" Then
                                    .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(CRitem.Invoiced))
                                    strSQLList = strSQLList & ",Invoiced"
                                    strSQLVals = strSQLVals & ",@Invoiced"
                                End If

                                If CRitem.IsManuallyClosed <> "" Then
                                    ' The line-level closed flag is parsed as a Boolean and listed
                                    ' only when present.
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(CRitem.IsManuallyClosed))
                                    strSQLList = strSQLList & ",IsManuallyClosed"
                                    strSQLVals = strSQLVals & ",@IsManuallyClosed"
                                End If

                                If CRitem.Other1 <> "" Then
                                    ' Other1 and Other2 are inserted as text when present.
                                    .Parameters.AddWithValue("@Other1", CRitem.Other1)
                                    strSQLList = strSQLList & ",Other1"
                                    strSQLVals = strSQLVals & ",@Other1"
                                End If

                                If CRitem.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", CRitem.Other2)
                                    strSQLList = strSQLList & ",Other2"
                                    strSQLVals = strSQLVals & ",@Other2"
                                End If

                                ' Always listed, with DBNull for an empty value. Every line
                                ' insert therefore carries these fifteen parameters in this
                                ' fixed position after Other2.
                                If CRitem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", CRitem.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                ' Appended outside the If/Else, so the fifteen custom columns
                                ' always follow Other2, or whichever optional column came last
                                ' before them.
                                strSQLList = strSQLList & ",CustomField1"
                                strSQLVals = strSQLVals & ",@CustomField1"

                                If CRitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", CRitem.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField2"
                                strSQLVals = strSQLVals & ",@CustomField2"

                                If CRitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", CRitem.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField3"
                                strSQLVals = strSQLVals & ",@CustomField3"

                                If CRitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", CRitem.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField4"
                                strSQLVals = strSQLVals & ",@CustomField4"

                                If CRitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", CRitem.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField5"
                                strSQLVals = strSQLVals & ",@CustomField5"

                                If CRitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", CRitem.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField6"
                                strSQLVals = strSQLVals & ",@CustomField6"

                                If CRitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", CRitem.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField7"
                                strSQLVals = strSQLVals & ",@CustomField7"

                                If CRitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", CRitem.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField8"
                                strSQLVals = strSQLVals & ",@CustomField8"

                                If CRitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", CRitem.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField9"
                                strSQLVals = strSQLVals & ",@CustomField9"

                                If CRitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", CRitem.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField10"
                                strSQLVals = strSQLVals & ",@CustomField10"

                                If CRitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", CRitem.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField11"
                                strSQLVals = strSQLVals & ",@CustomField11"

                                If CRitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", CRitem.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField12"
                                strSQLVals = strSQLVals & ",@CustomField12"

                                If CRitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", CRitem.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField13"
                                strSQLVals = strSQLVals & ",@CustomField13"

                                If CRitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", CRitem.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField14"
                                strSQLVals = strSQLVals & ",@CustomField14"

                                If CRitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", CRitem.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField15"
                                strSQLVals = strSQLVals & ",@CustomField15"

                                ' The parent key is written only when present. A line without
                                ' it still inserts, but with no parent key stored.
                                If CRitem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is inserted as text when present.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", CRitem.PARENT_IDKEY)
                                    strSQLList = strSQLList & ",PARENT_IDKEY"
                                    strSQLVals = strSQLVals & ",@PARENT_IDKEY"
                                End If

                                ' Written only when present, so ungrouped lines store no group
                                ' key. Member lines written in the group pass below carry one.
                                If CRitem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", CRitem.GroupPARENT_IDKEY)
                                    strSQLList = strSQLList & ",GroupPARENT_IDKEY"
                                    strSQLVals = strSQLVals & ",@GroupPARENT_IDKEY"
                                End If

                                ' SeqNum is appended last. Its parameter must stay the final
                                ' one added to match the VALUES list.
                                If CRitem.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", CRitem.SeqNum.ToString)
                                    strSQLList = strSQLList & ",SeqNum"
                                    strSQLVals = strSQLVals & ",@SeqNum"
                                End If

                                'finish insert sql statement
                                strSQLcmd = strSQLcmd & strSQLList & " ) " & "VALUES ( " & strSQLVals & " )"

                                ' The command is completed only after both lists are finished.
                                .Connection = oConnAccess
                                .CommandType = Data.CommandType.Text
                                .CommandText = strSQLcmd
                            End With

                            ' A rejected line stops this order's line loop, and
                            ' ChildTableEvent("") is then not raised for that order.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next

                        ' An empty table name marks the end of this order's lines.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The log names the order's TxnID, not the line's TxnLineID, with the last
                        ' statement built.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & itm.TxnID & ". " & strSQLcmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next

            'differences from other group Populates
            'salesorderlinegroupret
            For Each itm In _salesOrderList
                ' This pass runs after the plain line pass has finished for every order. The
                ' salesorderlineret delete for each order at the earlier step has therefore
                ' already run before this pass adds group member lines to that same table.
                If itm.salesOrderLineGroupRetList.Count > 0 Then
                    ' One Try per order covers the group delete, every group insert, each group's
                    ' member delete and all member inserts.
                    Try
                        'cancel requested
                        If gCancel Then
                            ' Cancelling here ends the last pass. Orders earlier in the list
                            ' keep their groups and member lines.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The group rows for this order are removed before reinsertion, as in
                        ' the other child passes, so reruns replace the groups rather than
                        ' adding to them.
                        DeleteChildRecordFromDB("salesorderlinegroupret", itm.TxnID)                        'always delete child records first
                        ' Announces the group table. The empty call after the loop closes it,
                        ' unless an exception or a cancel intervenes.
                        RaiseEvent ChildTableEvent("SalesOrderLineGroupRet")
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        ' Counts groups within this order only and restarts for each order.
                        Dim childRecordCnt As Long = 0
                        For Each CRitem In itm.salesOrderLineGroupRetList
                            childRecordCnt += 1
                            ' The total here is the batch-wide group count, while
                            ' childRecordCnt counts only this order's groups.
                            RaiseEvent ChildRecordEvent(childRecordCnt, salesorderlinegroupretcnt)
                            strSQLList = ""
                            strSQLVals = ""
                            ' Each group becomes one row in salesorderlinegroupret before its
                            ' member lines go to salesorderlineret.
                            strSQLcmd = "INSERT INTO salesorderlinegroupret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' TxnLineID opens both lists without a comma, so the group row
                                ' is well formed only when it has a TxnLineID.
                                If CRitem.TxnLineID <> "" Then
                                    ' The group's TxnLineID, when present, opens both lists.
                                    .Parameters.AddWithValue("@TxnLineID", CRitem.TxnLineID)
                                    strSQLList = strSQLList & "TxnLineID"
                                    strSQLVals = strSQLVals & "@TxnLineID"
                                End If

                                If CRitem.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference halves are each listed only when
                                    ' present.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", CRitem.ItemGroupRef_ListID)
                                    strSQLList = strSQLList & ",ItemGroupRef_ListID"
                                    strSQLVals = strSQLVals & ",@ItemGroupRef_ListID"
                                End If

                                If CRitem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", CRitem.ItemGroupRef_FullName)
                                    strSQLList = strSQLList & ",ItemGroupRef_FullName"
                                    strSQLVals = strSQLVals & ",@ItemGroupRef_FullName"
                                End If

                                If CRitem.Desc <> "" Then
                                    ' The group Desc is bound under @FooDesc to the bracketed
                                    ' [Desc] column, as in the line inserts.
                                    .Parameters.AddWithValue("@FooDesc", CRitem.Desc)
                                    strSQLList = strSQLList & ",[Desc]"                 'difference from other SDKFooService.Desc() ACCESS does not like Desc
                                    strSQLVals = strSQLVals & ",@FooDesc"
                                End If

                                ' Quantity is parsed as Decimal with the current culture. Text
                                ' it cannot read throws, and the rest of this order's groups
                                ' are skipped.
                                If CRitem.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(CRitem.Quantity))
                                    strSQLList = strSQLList & ",Quantity"
                                    strSQLVals = strSQLVals & ",@Quantity"
                                End If

                                ' Only "true" or "false", in any case, are accepted here.
                                ' Other text throws, and the order's remaining groups are
                                ' skipped.
                                If CRitem.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(CRitem.IsPrintItemsInGroup))
                                    strSQLList = strSQLList & ",IsPrintItemsInGroup"
                                    strSQLVals = strSQLVals & ",@IsPrintItemsInGroup"
                                End If

                                If CRitem.TotalAmount <> "" Then
                                    ' The group TotalAmount binds as Decimal. It is copied from
                                    ' the source, not summed from the member lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(CRitem.TotalAmount))
                                    strSQLList = strSQLList & ",TotalAmount"
                                    strSQLVals = strSQLVals & ",@TotalAmount"
                                End If

                                ' Always listed, with DBNull for empty values, in the same
                                ' fixed position as in the line inserts.
                                If CRitem.CustomField1 <> "" Then
                                    ' As with the lines, the custom fields are always bound, with
                                    ' DBNull for empty values.
                                    .Parameters.AddWithValue("@CustomField1", CRitem.CustomField1)
                                Else
                                    .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField1"
                                strSQLVals = strSQLVals & ",@CustomField1"

                                If CRitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", CRitem.CustomField2)
                                Else
                                    .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField2"
                                strSQLVals = strSQLVals & ",@CustomField2"

                                If CRitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", CRitem.CustomField3)
                                Else
                                    .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField3"
                                strSQLVals = strSQLVals & ",@CustomField3"

                                If CRitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", CRitem.CustomField4)
                                Else
                                    .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField4"
                                strSQLVals = strSQLVals & ",@CustomField4"

                                If CRitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", CRitem.CustomField5)
                                Else
                                    .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField5"
                                strSQLVals = strSQLVals & ",@CustomField5"

                                If CRitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", CRitem.CustomField6)
                                Else
                                    .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField6"
                                strSQLVals = strSQLVals & ",@CustomField6"

                                If CRitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", CRitem.CustomField7)
                                Else
                                    .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField7"
                                strSQLVals = strSQLVals & ",@CustomField7"

                                If CRitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", CRitem.CustomField8)
                                Else
                                    .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField8"
                                strSQLVals = strSQLVals & ",@CustomField8"

                                If CRitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", CRitem.CustomField9)
                                Else
                                    .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField9"
                                strSQLVals = strSQLVals & ",@CustomField9"

                                If CRitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", CRitem.CustomField10)
                                Else
                                    .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField10"
                                strSQLVals = strSQLVals & ",@CustomField10"

                                If CRitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", CRitem.CustomField11)
                                Else
                                    .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField11"
                                strSQLVals = strSQLVals & ",@CustomField11"

                                If CRitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", CRitem.CustomField12)
                                Else
                                    .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField12"
                                strSQLVals = strSQLVals & ",@CustomField12"

                                If CRitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", CRitem.CustomField13)
                                Else
                                    .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField13"
                                strSQLVals = strSQLVals & ",@CustomField13"

                                If CRitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", CRitem.CustomField14)
                                Else
                                    .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField14"
                                strSQLVals = strSQLVals & ",@CustomField14"

                                If CRitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", CRitem.CustomField15)
                                Else
                                    .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                End If
                                strSQLList = strSQLList & ",CustomField15"
                                strSQLVals = strSQLVals & ",@CustomField15"

                                If CRitem.PARENT_IDKEY <> "" Then
                                    ' The group's PARENT_IDKEY is inserted when present.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", CRitem.PARENT_IDKEY)
                                    strSQLList = strSQLList & ",PARENT_IDKEY"
                                    strSQLVals = strSQLVals & ",@PARENT_IDKEY"
                                End If

                                ' The group row itself is written with its own group key when
                                ' one is set. The member lines inserted below carry their own
                                ' GroupPARENT_IDKEY values from the source.
                                If CRitem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", CRitem.GroupPARENT_IDKEY)
                                    strSQLList = strSQLList & ",GroupPARENT_IDKEY"
                                    strSQLVals = strSQLVals & ",@GroupPARENT_IDKEY"
                                End If

                                ' SeqNum is appended last and its parameter added last, which
                                ' keeps the positional binding aligned.
                                If CRitem.SeqNum <> -1 Then
                                    ' SeqNum is bound as text, for example 3 as "3".
                                    .Parameters.AddWithValue("@SeqNum", CRitem.SeqNum.ToString)
                                    strSQLList = strSQLList & ",SeqNum"
                                    strSQLVals = strSQLVals & ",@SeqNum"
                                End If

                                'finish insert sql statement
                                strSQLcmd = strSQLcmd & strSQLList & " ) " & "VALUES ( " & strSQLVals & " )"

                                ' The connection and text are attached once the group statement is
                                ' complete.
                                .Connection = oConnAccess
                                .CommandType = Data.CommandType.Text
                                .CommandText = strSQLcmd
                            End With

                            ' The group row is written before its member lines, so each
                            ' group's own TxnLineID is in the table before lines that carry it
                            ' as GroupPARENT_IDKEY are inserted.
                            commandAccess.ExecuteNonQuery()
                            ' The group command is released before the member loop below reuses
                            ' commandAccess.
                            commandAccess.Dispose()

                            'salesorderlineret   summarized & detailed
                            '2. delete all child record group items from db
                            DeleteChildGroupRecordFromDB("salesorderlineret", CRitem.TxnLineID)

                            '3. insert all child record group items to db
                            For Each LineRetLine In CRitem.salesOrderLineRetList

                                ' Member lines of a group go into the same salesorderlineret
                                ' table as ungrouped lines. The preceding
                                ' DeleteChildGroupRecordFromDB call is keyed on this group's
                                ' TxnLineID, not on the order's TxnID.
                                strSQLList = ""
                                ' Member lines raise no ChildRecordEvent. Progress in this pass
                                ' moves once per group, however many lines the group holds.
                                strSQLVals = ""
                                ' Uses the same table and the same column set as the plain line
                                ' pass, built from LineRetLine instead of CRitem.
                                strSQLcmd = "INSERT INTO salesorderlineret ( "
                                ' A new command gives each member line an empty parameter
                                ' collection.
                                commandAccess = New OleDb.OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()

                                    ' As in the other inserts, this first column carries no
                                    ' comma. A member line without a TxnLineID yields lists
                                    ' that start with ",".
                                    If LineRetLine.TxnLineID <> "" Then
                                        ' The member line's TxnLineID opens both lists when
                                        ' present.
                                        .Parameters.AddWithValue("@TxnLineID", LineRetLine.TxnLineID)
                                        strSQLList = strSQLList & "TxnLineID"
                                        strSQLVals = strSQLVals & "@TxnLineID"
                                    End If

                                    If LineRetLine.ItemRef_ListID <> "" Then
                                        ' The member's item reference halves are each listed only
                                        ' when present.
                                        .Parameters.AddWithValue("@ItemRef_ListID", LineRetLine.ItemRef_ListID)
                                        strSQLList = strSQLList & ",ItemRef_ListID"
                                        strSQLVals = strSQLVals & ",@ItemRef_ListID"
                                    End If

                                    If LineRetLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", LineRetLine.ItemRef_FullName)
                                        strSQLList = strSQLList & ",ItemRef_FullName"
                                        strSQLVals = strSQLVals & ",@ItemRef_FullName"
                                    End If

                                    If LineRetLine.Desc <> "" Then
                                        ' The member line's Desc uses the bracketed column and the
                                        ' @FooDesc name, as in the plain line insert.
                                        .Parameters.AddWithValue("@FooDesc", LineRetLine.Desc)
                                        strSQLList = strSQLList & ",[Desc]"                 'difference from other SDKFooService.Desc() ACCESS does not like Desc
                                        strSQLVals = strSQLVals & ",@FooDesc"
                                    End If

                                    If LineRetLine.Quantity <> "" Then
                                        ' The member Quantity binds as Decimal with the current
                                        ' culture.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(LineRetLine.Quantity))
                                        strSQLList = strSQLList & ",Quantity"
                                        strSQLVals = strSQLVals & ",@Quantity"
                                    End If

                                    If LineRetLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", LineRetLine.UnitOfMeasure)
                                        strSQLList = strSQLList & ",UnitOfMeasure"
                                        strSQLVals = strSQLVals & ",@UnitOfMeasure"
                                    End If

                                    If LineRetLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", LineRetLine.OverrideUOMSetRef_ListID)
                                        strSQLList = strSQLList & ",OverrideUOMSetRef_ListID"
                                        strSQLVals = strSQLVals & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If LineRetLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", LineRetLine.OverrideUOMSetRef_FullName)
                                        strSQLList = strSQLList & ",OverrideUOMSetRef_FullName"
                                        strSQLVals = strSQLVals & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If LineRetLine.Rate <> "" Then
                                        ' The member Rate binds as Decimal when present.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(LineRetLine.Rate))
                                        strSQLList = strSQLList & ",Rate"
                                        strSQLVals = strSQLVals & ",@Rate"
                                    End If

                                    If LineRetLine.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(LineRetLine.RatePercent))
                                        strSQLList = strSQLList & ",RatePercent"
                                        strSQLVals = strSQLVals & ",@RatePercent"
                                    End If

                                    If LineRetLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", LineRetLine.ClassRef_ListID)
                                        strSQLList = strSQLList & ",ClassRef_ListID"
                                        strSQLVals = strSQLVals & ",@ClassRef_ListID"
                                    End If

                                    If LineRetLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", LineRetLine.ClassRef_FullName)
                                        strSQLList = strSQLList & ",ClassRef_FullName"
                                        strSQLVals = strSQLVals & ",@ClassRef_FullName"
                                    End If

                                    If LineRetLine.Amount <> "" Then
                                        ' The member Amount binds as Decimal when present.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(LineRetLine.Amount))
                                        strSQLList = strSQLList & ",Amount"
                                        strSQLVals = strSQLVals & ",@Amount"
                                    End If

                                    If LineRetLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", LineRetLine.InvSiteRef_ListID)
                                        strSQLList = strSQLList & ",InvSiteRef_ListID"
                                        strSQLVals = strSQLVals & ",@InvSiteRef_ListID"
                                    End If

                                    If LineRetLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", LineRetLine.InvSiteRef_FullName)
                                        strSQLList = strSQLList & ",InvSiteRef_FullName"
                                        strSQLVals = strSQLVals & ",@InvSiteRef_FullName"
                                    End If

                                    If LineRetLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", LineRetLine.InvSiteLocRef_ListID)
                                        strSQLList = strSQLList & ",InvSiteLocRef_ListID"
                                        strSQLVals = strSQLVals & ",@InvSiteLocRef_ListID"
                                    End If

                                    If LineRetLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", LineRetLine.InvSiteLocRef_FullName)
                                        strSQLList = strSQLList & ",InvSiteLocRef_FullName"
                                        strSQLVals = strSQLVals & ",@InvSiteLocRef_FullName"
                                    End If

                                    If LineRetLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", LineRetLine.SerialNumber)
                                        strSQLList = strSQLList & ",SerialNumber"
                                        strSQLVals = strSQLVals & ",@SerialNumber"
                                    End If

                                    If LineRetLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", LineRetLine.LotNumber)
                                        strSQLList = strSQLList & ",LotNumber"
                                        strSQLVals = strSQLVals & ",@LotNumber"
                                    End If

                                    If LineRetLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", LineRetLine.SalesTaxCodeRef_ListID)
                                        strSQLList = strSQLList & ",SalesTaxCodeRef_ListID"
                                        strSQLVals = strSQLVals & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If LineRetLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", LineRetLine.SalesTaxCodeRef_FullName)
                                        strSQLList = strSQLList & ",SalesTaxCodeRef_FullName"
                                        strSQLVals = strSQLVals & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If LineRetLine.Invoiced <> "" Then
                                        ' The member's Invoiced value is parsed as Decimal, like
                                        ' the plain lines.
                                        .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(LineRetLine.Invoiced))
                                        strSQLList = strSQLList & ",Invoiced"
                                        strSQLVals = strSQLVals & ",@Invoiced"
                                    End If

                                    If LineRetLine.IsManuallyClosed <> "" Then
                                        ' The member's closed flag accepts only "true" or "false"
                                        ' text.
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(LineRetLine.IsManuallyClosed))
                                        strSQLList = strSQLList & ",IsManuallyClosed"
                                        strSQLVals = strSQLVals & ",@IsManuallyClosed"
                                    End If

                                    If LineRetLine.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", LineRetLine.Other1)
                                        strSQLList = strSQLList & ",Other1"
                                        strSQLVals = strSQLVals & ",@Other1"
                                    End If

                                    If LineRetLine.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", LineRetLine.Other2)
                                        strSQLList = strSQLList & ",Other2"
                                        strSQLVals = strSQLVals & ",@Other2"
                                    End If

                                    ' The member lines use the same column order and rules as
                                    ' the ungrouped line insert above. A change to one insert
                                    ' should be mirrored in the other.
                                    If LineRetLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", LineRetLine.CustomField1)
                                    Else
                                        .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                                    End If
                                    ' Appended outside the If/Else, so every member insert lists
                                    ' all fifteen custom columns.
                                    strSQLList = strSQLList & ",CustomField1"
                                    strSQLVals = strSQLVals & ",@CustomField1"

                                    If LineRetLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", LineRetLine.CustomField2)
                                    Else
                                        .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField2"
                                    strSQLVals = strSQLVals & ",@CustomField2"

                                    If LineRetLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", LineRetLine.CustomField3)
                                    Else
                                        .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField3"
                                    strSQLVals = strSQLVals & ",@CustomField3"

                                    If LineRetLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", LineRetLine.CustomField4)
                                    Else
                                        .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField4"
                                    strSQLVals = strSQLVals & ",@CustomField4"

                                    If LineRetLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", LineRetLine.CustomField5)
                                    Else
                                        .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField5"
                                    strSQLVals = strSQLVals & ",@CustomField5"

                                    If LineRetLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", LineRetLine.CustomField6)
                                    Else
                                        .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField6"
                                    strSQLVals = strSQLVals & ",@CustomField6"

                                    If LineRetLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", LineRetLine.CustomField7)
                                    Else
                                        .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField7"
                                    strSQLVals = strSQLVals & ",@CustomField7"

                                    If LineRetLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", LineRetLine.CustomField8)
                                    Else
                                        .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField8"
                                    strSQLVals = strSQLVals & ",@CustomField8"

                                    If LineRetLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", LineRetLine.CustomField9)
                                    Else
                                        .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField9"
                                    strSQLVals = strSQLVals & ",@CustomField9"

                                    If LineRetLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", LineRetLine.CustomField10)
                                    Else
                                        .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField10"
                                    strSQLVals = strSQLVals & ",@CustomField10"

                                    If LineRetLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", LineRetLine.CustomField11)
                                    Else
                                        .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField11"
                                    strSQLVals = strSQLVals & ",@CustomField11"

                                    If LineRetLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", LineRetLine.CustomField12)
                                    Else
                                        .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField12"
                                    strSQLVals = strSQLVals & ",@CustomField12"

                                    If LineRetLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", LineRetLine.CustomField13)
                                    Else
                                        .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField13"
                                    strSQLVals = strSQLVals & ",@CustomField13"

                                    If LineRetLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", LineRetLine.CustomField14)
                                    Else
                                        .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField14"
                                    strSQLVals = strSQLVals & ",@CustomField14"

                                    If LineRetLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", LineRetLine.CustomField15)
                                    Else
                                        .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                                    End If
                                    strSQLList = strSQLList & ",CustomField15"
                                    strSQLVals = strSQLVals & ",@CustomField15"

                                    ' The member's PARENT_IDKEY comes from the source line.
                                    If LineRetLine.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", LineRetLine.PARENT_IDKEY)
                                        strSQLList = strSQLList & ",PARENT_IDKEY"
                                        strSQLVals = strSQLVals & ",@PARENT_IDKEY"
                                    End If

                                    ' The member's GroupPARENT_IDKEY is taken from the source
                                    ' line. Nothing here sets it from the enclosing group's
                                    ' TxnLineID.
                                    If LineRetLine.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", LineRetLine.GroupPARENT_IDKEY)
                                        strSQLList = strSQLList & ",GroupPARENT_IDKEY"
                                        strSQLVals = strSQLVals & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' SeqNum is the member line's own value, bound as text, and -1
                                    ' omits it.
                                    If LineRetLine.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", LineRetLine.SeqNum.ToString)
                                        strSQLList = strSQLList & ",SeqNum"
                                        strSQLVals = strSQLVals & ",@SeqNum"
                                    End If

                                    'finish insert sql statement
                                    strSQLcmd = strSQLcmd & strSQLList & " ) " & "VALUES ( " & strSQLVals & " )"

                                    ' The member command is completed only after both lists are
                                    ' finished.
                                    .Connection = oConnAccess
                                    .CommandType = Data.CommandType.Text
                                    .CommandText = strSQLcmd
                                End With

                                ' A failure here ends the whole order in this pass. Groups and
                                ' member lines already written for it stay, and the remaining
                                ' groups of the order are not written.
                                commandAccess.ExecuteNonQuery()
                                ' The member command is released before the next member line, or
                                ' the next group, reuses commandAccess.
                                commandAccess.Dispose()
                            Next
                        Next

                        ' An empty table name marks the end of this order's groups and their
                        ' member lines.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The log names the order's TxnID with the last statement built, which may
                        ' belong to a group row or to a member line.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & itm.TxnID & ". " & strSQLcmd & " " & ex.Message, gMyName, False)
                        ' The failure is also reported through NewError. Groups of later orders
                        ' are still written.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                End If
            Next
        End If
    End Sub
#End Region
End Class
