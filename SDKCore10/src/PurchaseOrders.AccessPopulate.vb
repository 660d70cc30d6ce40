Imports System.Data.OleDb

Partial Public Class PurchaseOrders

#Region "MS Access populate Region"

    ''' <summary>
    ''' Writes each purchase order to the purchaseorder table, updating the row whose TxnID matches
    ''' or inserting a new row. When gSupportSubTablesPopulate is True, it then replaces the stored
    ''' linked transactions, order lines and line groups of each order. Each order runs in its own
    ''' Try, so a value that fails to convert or a statement the database rejects is logged through
    ''' glog and NewError, and the loop moves on to the next order. No transaction wraps any of
    ''' this: rows written before a failure or a cancel stay in the database. Progress is reported
    ''' through StatusEvent, RecordEvent, ChildTableEvent and ChildRecordEvent, and cancellation
    ''' through CancelEvent.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _purchaseOrderList As List(Of PurchaseOrder))
        ' Holds only the text of the existence query. It gets the same string for each order that
        ' runs the check and is read nowhere else, so it carries no state from one order to the
        ' next.
        Dim sql As String = ""
        ' Shared by the main UPDATE or INSERT and by every child INSERT further down. Each Catch
        ' writes whatever it holds at that moment into the log, so the logged text is the
        ' statement most recently being built. That text can be only partly assembled when a
        ' conversion threw before the builder finished.
        Dim insertSQL As String = ""
        ' Column list of the INSERT being built. It is emptied before each INSERT and grows one
        ' name at a time. Only the first field of each builder is appended without a leading
        ' comma.
        Dim insertSQLFields As String = ""
        ' Placeholder list that grows in step with insertSQLFields, one placeholder for each
        ' column name. Both lists have to end with the same number of entries. The parameter
        ' collection has to hold that same number of values, in that same order.
        Dim insertSQLValues As String = ""
        ' Holds the COUNT(*) result of the existence check. It is declared outside the loop, so
        ' when the check is skipped for an order it keeps the value it had for the previous order,
        ' and 0 for the first.
        Dim myScalar As Object = 0

        ' Running total of linked transactions over the orders whose main row was written. It is
        ' complete only after the main loop finishes, which is why the child passes run
        ' afterwards. For two written orders with 2 and 3 linked transactions, it is 5 when the
        ' linked pass starts.
        Dim linkedTxnRowCount As Long = 0
        ' Running total of order lines, summed in the same way. It is also the second argument of
        ' the line progress events raised inside the line-group pass, not only in the line pass.
        Dim purchaseOrderLineRetRowCount As Long = 0
        ' Running total of line groups. It is used as the second argument of the group progress
        ' events at the start of each group in the line-group pass.
        Dim purchaseOrderLineGroupRetRowCount As Long = 0

        ' Populate Main table

        For Each _PurchaseOrder As PurchaseOrder In _purchaseOrderList
            ' The Try covers all the work for one order: the cancel check, the existence query,
            ' every string conversion and the write itself. Any exception from these lands in this
            ' order's Catch and leaves the other orders unaffected.
            Try

                ' Cancellation is checked only at the start of each order, so an order already
                ' started is always finished first. Return skips every remaining order and all
                ' three child passes, while rows already written stay in the database.
                If gCancel = True Then
                    ' CancelEvent is raised before returning so that a listener learns the run
                    ' stopped. No RecordEvent follows for this order, and gRowsAdded and
                    ' gRowsUpdated keep the counts reached so far.
                    RaiseEvent CancelEvent()
                    Return
                End If

                ' Cleared at the start of every order so that a failure in the existence check
                ' logs an empty statement rather than the SQL built for the previous order.
                insertSQL = ""

                ' Raised once per order, with the same text each time. In VB, RaiseEvent does
                ' nothing when no handler is attached, so the method runs the same with or without
                ' a listener.
                RaiseEvent StatusEvent("Sending to database: " & "PurchaseOrder")

                ' Check if the record exists

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Any number of rows sharing this TxnID counts as found. The UPDATE below has
                    ' the same WHERE clause, so it changes every one of those rows, not just one.
                    sql = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = @TxnID"
                    ' The command is built on oConnAccess, which has to be open already.
                    ' ExecuteScalar does not open a connection and throws when it is closed, which
                    ' would send every order to the Catch in turn.
                    commandAccess = New OleDbCommand(sql, oConnAccess)
                    ' When the order carries no TxnID, the If operator substitutes an empty string
                    ' for Nothing, so the count query always receives a string value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_PurchaseOrder.TxnID, ""))
                    ' COUNT(*) always yields exactly one row, so ExecuteScalar returns the count
                    ' itself and never Nothing here. An order whose TxnID matches no row gets 0
                    ' and takes the INSERT path.
                    myScalar = commandAccess.ExecuteScalar
                End If

                ' myScalar is an Object, and this comparison is resolved late-bound against the
                ' numeric COUNT(*) that ExecuteScalar returned. Any count of 1 or more takes the
                ' UPDATE path, and 0 takes the INSERT path. When the check above did not run, the
                ' branch follows whatever myScalar still holds.
                If myScalar > 0 Then

                    ' Found record so update record
                    insertSQL = "UPDATE purchaseorder Set "
                    ' OleDb commands of type Text bind parameters by position, not by name, so the
                    ' "@Name" in the SQL text and the name given to AddWithValue are never matched
                    ' to each other. Each AddWithValue in this block has to be made in the same
                    ' order as its placeholder appears in the SET list. If a parameter is added
                    ' out of step with its clause, its value lands in whatever column holds that
                    ' position, and no error is raised as long as the types convert. When a field
                    ' is added or moved, its AddWithValue and its string append must move
                    ' together, and the TxnID parameter must stay last.
                    commandAccess = New OleDbCommand
                    ' Everything inside the With block refers to this new command. The parameters
                    ' and the text are therefore attached to the same object that is executed
                    ' right after the block.
                    With commandAccess
                        .Parameters.Clear()
                        ' Good practise to have valid fields
                        If _PurchaseOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses using the current culture, so the same
                            ' text can read as a different day and month on a machine with other
                            ' regional settings, or fail there. A string it cannot parse throws
                            ' FormatException, and the order goes to the Catch with no row
                            ' written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_PurchaseOrder.TimeCreated))
                            ' This is the only SET clause written without a leading comma; every
                            ' clause after it starts with ",". TimeCreated therefore has to remain
                            ' the first clause in this block, and any new field has to be appended
                            ' with a leading comma.
                            insertSQL = insertSQL & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified is parsed with the same current-culture rule as
                        ' TimeCreated. When it is empty, the clause and the parameter are both
                        ' left out, so the stored time stays as it was.
                        If _PurchaseOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_PurchaseOrder.TimeModified))
                            insertSQL = insertSQL & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is passed as text with no conversion. Unlike the date and
                        ' number fields around it, it cannot make the order fail before the
                        ' statement runs.
                        If _PurchaseOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _PurchaseOrder.EditSequence)
                            insertSQL = insertSQL & ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse uses the Integer number style, which allows surrounding
                        ' white space and a leading sign. " 42 " gives 42 and "-7" gives -7, while
                        ' "1,000", which has a group separator, throws.
                        If _PurchaseOrder.TxnNumber <> "" Then
                            ' Integer.Parse accepts only a whole number within the Int32 range.
                            ' "12.0", "1e3" or anything above 2147483647 throws, and the order is
                            ' skipped with nothing written. The parse happens before the statement
                            ' runs, so a bad TxnNumber prevents the whole row from being written,
                            ' not just this column.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_PurchaseOrder.TxnNumber))
                            ' The clause is appended only after Integer.Parse has succeeded. The
                            ' statement text and the parameter list therefore never fall out of
                            ' step for this field.
                            insertSQL = insertSQL & ",TxnNumber=@TxnNumber"

                        End If
                        ' From here on, reference, address, note and text fields are always part
                        ' of the UPDATE. When the incoming value is empty, DBNull is written, so a
                        ' value cleared at the source is also cleared in the stored row. Because
                        ' every one of these columns is always named, the purchaseorder table has
                        ' to have all of them or every update fails.
                        If _PurchaseOrder.VendorRef_ListID <> "" Then
                            ' The vendor reference is sent as plain text. AddWithValue infers the
                            ' parameter type from the value, so a String here becomes a Unicode
                            ' text parameter.
                            .Parameters.AddWithValue("@VendorRef_ListID", _PurchaseOrder.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, so a blank vendor reference is
                            ' stored as a database null rather than as a zero-length string.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' The clause is appended after the If/Else, so exactly one parameter and
                        ' one placeholder are added whichever branch ran. With TimeCreated and
                        ' TimeModified set and EditSequence and TxnNumber empty, this is the third
                        ' parameter. With only TimeCreated set, it is the second.
                        insertSQL = insertSQL & ",VendorRef_ListID=@VendorRef_ListID"
                        ' The ListID and the FullName are handled independently. An order that
                        ' carries only one of them stores the other as null, and nothing here
                        ' checks that the two agree.
                        If _PurchaseOrder.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", _PurchaseOrder.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorRef_FullName=@VendorRef_FullName"
                        ' The class reference pair follows the same rule. Each half is written or
                        ' nulled on its own, so a class removed at the source clears both columns
                        ' on the next update.
                        If _PurchaseOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _PurchaseOrder.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        If _PurchaseOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _PurchaseOrder.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        ' The inventory site references are nulled when absent, so an order sent
                        ' without a site has its stored site cleared. A missing TxnDate further
                        ' down leaves the stored date in place instead.
                        If _PurchaseOrder.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _PurchaseOrder.InvSiteRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        If _PurchaseOrder.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _PurchaseOrder.InvSiteRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        ' The site location pair is independent of the site pair above. A row can
                        ' hold a location with no site if only the location is sent.
                        If _PurchaseOrder.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _PurchaseOrder.InvSiteLocRef_ListID)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        If _PurchaseOrder.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _PurchaseOrder.InvSiteLocRef_FullName)
                        Else
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        ' The ship-to entity pair has its own columns, separate from the
                        ' ShipAddress fields further down. One can be null while the other is
                        ' filled.
                        If _PurchaseOrder.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", _PurchaseOrder.ShipToEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipToEntityRef_ListID=@ShipToEntityRef_ListID"
                        If _PurchaseOrder.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", _PurchaseOrder.ShipToEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipToEntityRef_FullName=@ShipToEntityRef_FullName"
                        ' The template reference pair completes the twelve reference clauses that
                        ' every UPDATE carries: two each for vendor, class, inventory site, site
                        ' location, ship-to entity and template.
                        If _PurchaseOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _PurchaseOrder.TemplateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",TemplateRef_ListID=@TemplateRef_ListID"
                        If _PurchaseOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _PurchaseOrder.TemplateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TemplateRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",TemplateRef_FullName=@TemplateRef_FullName"
                        ' TxnDate, like the other date, amount, count and flag fields in this
                        ' block, is only set when the incoming string is non-empty. An empty value
                        ' leaves the stored column as it was rather than nulling it. This differs
                        ' from the reference and address fields around it, which are overwritten
                        ' with DBNull when empty.
                        If _PurchaseOrder.TxnDate <> "" Then
                            ' TxnDate goes through Convert.ToDateTime like the time stamps. A
                            ' date-only string yields a DateTime at midnight of that day, and that
                            ' full value is what is bound.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_PurchaseOrder.TxnDate))
                            insertSQL = insertSQL & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is passed as text, so a value with leading zeros such as
                        ' "00123" keeps them. No numeric parse is applied.
                        If _PurchaseOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _PurchaseOrder.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' RefNumber is always named even though it comes right after the
                        ' conditional TxnDate. Its position in the list shifts by one depending on
                        ' whether TxnDate was added. That shift is harmless only because its
                        ' AddWithValue moves with it.
                        insertSQL = insertSQL & ",RefNumber=@RefNumber"
                        ' The ten vendor address clauses (Addr1 to Addr5, City, State, PostalCode,
                        ' Country and Note) are each written or nulled on their own. An address
                        ' sent with only Addr1 and City clears the other eight parts in the stored
                        ' row.
                        If _PurchaseOrder.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", _PurchaseOrder.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        ' Each address line is its own parameter, and nothing here joins or splits
                        ' lines. Text that arrives in Addr2 is stored in VendorAddress_Addr2 only.
                        If _PurchaseOrder.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", _PurchaseOrder.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        If _PurchaseOrder.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", _PurchaseOrder.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        If _PurchaseOrder.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", _PurchaseOrder.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        If _PurchaseOrder.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", _PurchaseOrder.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        If _PurchaseOrder.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", _PurchaseOrder.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_City=@VendorAddress_City"
                        ' State is kept as text, with no check against any list of codes.
                        If _PurchaseOrder.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", _PurchaseOrder.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_State=@VendorAddress_State"
                        ' PostalCode is kept as text. Codes with letters, spaces or leading zeros
                        ' are stored exactly as received.
                        If _PurchaseOrder.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", _PurchaseOrder.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        If _PurchaseOrder.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", _PurchaseOrder.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Country=@VendorAddress_Country"
                        If _PurchaseOrder.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", _PurchaseOrder.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorAddress_Note=@VendorAddress_Note"
                        ' The ship address uses the same ten clauses as the vendor address, in the
                        ' same order. Every UPDATE therefore carries twenty address parameters.
                        If _PurchaseOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _PurchaseOrder.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If _PurchaseOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _PurchaseOrder.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If _PurchaseOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _PurchaseOrder.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If _PurchaseOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _PurchaseOrder.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If _PurchaseOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _PurchaseOrder.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If _PurchaseOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _PurchaseOrder.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_City=@ShipAddress_City"
                        If _PurchaseOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _PurchaseOrder.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_State=@ShipAddress_State"
                        If _PurchaseOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _PurchaseOrder.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If _PurchaseOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _PurchaseOrder.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipAddress_Country=@ShipAddress_Country"
                        If _PurchaseOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _PurchaseOrder.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        ' After this clause the UPDATE already holds 33 clauses that are present
                        ' every time: 12 references, RefNumber and 20 address parts.
                        insertSQL = insertSQL & ",ShipAddress_Note=@ShipAddress_Note"
                        ' The terms reference pair is always written, so terms removed at the
                        ' source are cleared in the stored row. The due date that follows is not
                        ' always written, and keeps its old value when empty.
                        If _PurchaseOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _PurchaseOrder.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",TermsRef_ListID=@TermsRef_ListID"
                        If _PurchaseOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _PurchaseOrder.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",TermsRef_FullName=@TermsRef_FullName"
                        ' DueDate and ExpectedDate are conditional. An order whose expected date
                        ' was cleared at the source keeps the previously stored ExpectedDate,
                        ' because an empty value adds neither a clause nor a parameter.
                        If _PurchaseOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_PurchaseOrder.DueDate))
                            insertSQL = insertSQL & ",DueDate=@DueDate"
                        End If
                        If _PurchaseOrder.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(_PurchaseOrder.ExpectedDate))
                            insertSQL = insertSQL & ",ExpectedDate=@ExpectedDate"
                        End If
                        ' The ship method reference pair is always written, like the other
                        ' references. With the terms pair, it brings the count of always-present
                        ' clauses to 37.
                        If _PurchaseOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _PurchaseOrder.ShipMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        If _PurchaseOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _PurchaseOrder.ShipMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        ' FOB is free text, passed as it is and nulled when empty. It is the 38th
                        ' always-present clause.
                        If _PurchaseOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", _PurchaseOrder.FOB)
                        Else
                            .Parameters.AddWithValue("@FOB", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",FOB=@FOB"
                        If _PurchaseOrder.TotalAmount <> "" Then
                            ' Convert.ToDecimal also parses with the current culture's decimal and
                            ' group separators. "1234.50" reads as 1234.50 where "." is the
                            ' decimal separator, but the same text can fail or give another value
                            ' where "," is. A failure here skips the whole order.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_PurchaseOrder.TotalAmount))
                            insertSQL = insertSQL & ",TotalAmount=@TotalAmount"
                        End If
                        ' The currency references, ExchangeRate, TotalAmountInHomeCurrency, the
                        ' sales tax code references, ExternalGUID and UserData are only written
                        ' when present. An empty value here keeps whatever the row already holds.
                        ' The vendor, class, site, ship-to and template references above are
                        ' cleared to DBNull instead.
                        If _PurchaseOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _PurchaseOrder.CurrencyRef_ListID)
                            insertSQL = insertSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        ' CurrencyRef_FullName is checked separately from CurrencyRef_ListID. An
                        ' update can therefore replace the stored ListID while keeping the stored
                        ' FullName when only the ListID is sent.
                        If _PurchaseOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _PurchaseOrder.CurrencyRef_FullName)
                            insertSQL = insertSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is converted to Decimal rather than Double. A rate such as
                        ' 1.1 is therefore held exactly in base ten instead of as a nearby binary
                        ' fraction.
                        If _PurchaseOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_PurchaseOrder.ExchangeRate))
                            insertSQL = insertSQL & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' TotalAmountInHomeCurrency is parsed on its own. This code never computes
                        ' it from TotalAmount and ExchangeRate, so the stored values are whatever
                        ' the source sent.
                        If _PurchaseOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_PurchaseOrder.TotalAmountInHomeCurrency))
                            insertSQL = insertSQL & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If _PurchaseOrder.Memo <> "" Then
                            ' Memo is a reserved word in Access SQL, so the column name has to
                            ' stay in square brackets. The parameter name does not match the
                            ' column, which has no effect because binding is by position; only its
                            ' place in the list matters.
                            .Parameters.AddWithValue("@FooMemo", _PurchaseOrder.Memo)
                        Else
                            ' An empty memo writes a null. Memo belongs to the always-named group,
                            ' unlike the conditional currency fields just above it.
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",[Memo]=@FooMemo"
                        ' VendorMsg is always named and nulled when empty. With Memo, it brings
                        ' the count of always-present clauses to 40.
                        If _PurchaseOrder.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", _PurchaseOrder.VendorMsg)
                        Else
                            .Parameters.AddWithValue("@VendorMsg", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",VendorMsg=@VendorMsg"
                        If _PurchaseOrder.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean(String) accepts only "True" or "False", ignoring
                            ' case and surrounding white space. Strings such as "1", "0" or "yes"
                            ' throw FormatException, which sends this order to the Catch below
                            ' with no row written for it. The same rule holds for every flag field
                            ' in this method.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_PurchaseOrder.IsToBePrinted))
                            ' The clause is appended only after the conversion has succeeded. The
                            ' parameter holds a Boolean, not the original text.
                            insertSQL = insertSQL & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        ' IsToBeEmailed and IsTaxIncluded follow the same rule. An empty flag
                        ' leaves the stored flag unchanged rather than setting it to False.
                        If _PurchaseOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_PurchaseOrder.IsToBeEmailed))
                            insertSQL = insertSQL & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If _PurchaseOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_PurchaseOrder.IsTaxIncluded))
                            insertSQL = insertSQL & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The sales tax code reference is conditional in the UPDATE, unlike the
                        ' vendor and class references. An order that stops carrying a tax code
                        ' keeps its old stored one.
                        If _PurchaseOrder.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _PurchaseOrder.SalesTaxCodeRef_ListID)
                            insertSQL = insertSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If _PurchaseOrder.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _PurchaseOrder.SalesTaxCodeRef_FullName)
                            insertSQL = insertSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' Other1 and Other2 are always named and DBNull when empty. They bring the
                        ' count of always-present clauses to 42.
                        If _PurchaseOrder.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", _PurchaseOrder.Other1)
                        Else
                            .Parameters.AddWithValue("@Other1", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",Other1=@Other1"
                        If _PurchaseOrder.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", _PurchaseOrder.Other2)
                        Else
                            .Parameters.AddWithValue("@Other2", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",Other2=@Other2"
                        ' IsManuallyClosed and IsFullyReceived are conditional, so a blank value
                        ' keeps the stored flag as it was.
                        If _PurchaseOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_PurchaseOrder.IsManuallyClosed))
                            insertSQL = insertSQL & ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        If _PurchaseOrder.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(_PurchaseOrder.IsFullyReceived))
                            insertSQL = insertSQL & ",IsFullyReceived=@IsFullyReceived"
                        End If
                        ' ExternalGUID is passed as the raw string. No Guid parse is done, so any
                        ' text is written exactly as received.
                        If _PurchaseOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _PurchaseOrder.ExternalGUID)
                            insertSQL = insertSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom field clauses are unconditional. They complete the 57
                        ' clauses present in every UPDATE: the 42 always-present clauses before
                        ' this point plus these 15.
                        If _PurchaseOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _PurchaseOrder.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField1=@CustomField1"
                        ' Each custom field adds exactly one parameter whether it is filled or
                        ' not. The fifteen together occupy consecutive positions. Their offset
                        ' depends on how many of IsManuallyClosed, IsFullyReceived and
                        ' ExternalGUID were added before them.
                        If _PurchaseOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _PurchaseOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField2=@CustomField2"
                        If _PurchaseOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _PurchaseOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField3=@CustomField3"
                        If _PurchaseOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _PurchaseOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField4=@CustomField4"
                        If _PurchaseOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _PurchaseOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField5=@CustomField5"
                        If _PurchaseOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _PurchaseOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField6=@CustomField6"
                        If _PurchaseOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _PurchaseOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField7=@CustomField7"
                        If _PurchaseOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _PurchaseOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField8=@CustomField8"
                        If _PurchaseOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _PurchaseOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField9=@CustomField9"
                        If _PurchaseOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _PurchaseOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField10=@CustomField10"
                        If _PurchaseOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _PurchaseOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField11=@CustomField11"
                        If _PurchaseOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _PurchaseOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField12=@CustomField12"
                        If _PurchaseOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _PurchaseOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField13=@CustomField13"
                        If _PurchaseOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _PurchaseOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField14=@CustomField14"
                        If _PurchaseOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _PurchaseOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        insertSQL = insertSQL & ",CustomField15=@CustomField15"
                        ' UserData is the last SET clause when present. Counting it, the SET list
                        ' holds between 57 and 78 clauses, and the TxnID parameter makes 58 to 79
                        ' parameters in all.
                        If _PurchaseOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _PurchaseOrder.UserData)
                            insertSQL = insertSQL & ",UserData=@UserData"
                        End If

                        ' When TimeCreated is empty, the first clause appended is
                        ' ",VendorRef_ListID=@VendorRef_ListID", so the text reads "UPDATE
                        ' purchaseorder Set ,VendorRef_ListID=...". This Replace removes that
                        ' comma. When TimeCreated is present, the text starts "Set TimeCreated="
                        ' and the Replace changes nothing. String.Replace matches
                        ' case-sensitively, so this search text has to match the opening text
                        ' exactly.
                        insertSQL = insertSQL.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")
                        ' Finish off the insert SQL
                        If _PurchaseOrder.TxnID <> "" Then
                            ' The TxnID parameter is added last because its placeholder is the
                            ' last one in the text, after every SET clause. Moving this
                            ' AddWithValue earlier would bind the TxnID value to a SET column and
                            ' shift every value after it by one.
                            .Parameters.AddWithValue("@TxnID", _PurchaseOrder.TxnID)
                            ' The WHERE clause is appended after the Replace, so the Replace never
                            ' touches it. Its placeholder is the last one in the text, matching
                            ' the parameter added just above.
                            insertSQL = insertSQL & " WHERE TxnID=@TxnID"
                        End If

                        ' Execute the insertSQL
                        .Connection = oConnAccess
                        ' Text is also the default command type. The connection and the text are
                        ' set after the parameters, which works because nothing is sent until
                        ' ExecuteNonQuery.
                        .CommandType = CommandType.Text
                        ' CommandText receives the finished statement only once, after every
                        ' clause has been appended and the Replace has been applied.
                        .CommandText = insertSQL
                    End With
                    ' The UPDATE runs here. If the database rejects it, for example because a
                    ' named column does not exist, the exception goes straight to the Catch and
                    ' gRowsUpdated is not increased.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted as updated as soon as ExecuteNonQuery returns, whatever number of
                    ' rows it reports as affected.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' Didn't find record so insert a new record
                    insertSQLFields = ""
                    ' Both lists are cleared for each INSERT, because they still hold text from
                    ' the previous order or child row.
                    insertSQLValues = ""

                    ' The INSERT builds a column list and a value list in step, one entry each per
                    ' field, plus one AddWithValue in the same order. Optional fields with an
                    ' empty value are left out entirely, so those columns take whatever the table
                    ' supplies for omitted columns. Because placeholders bind by position, the
                    ' three appends for a field must always stay together and in the same order.
                    insertSQL = "INSERT INTO purchaseorder ( "
                    ' A fresh command is created for the INSERT, separate from the one used by the
                    ' existence check, so no parameter from the count query is carried over.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Good practise to have valid fields
                        If _PurchaseOrder.TxnID <> "" Then
                            ' The parent TxnID is the first column. If it is empty, the first name
                            ' appended is ",TimeCreated" or a later field, so the column list
                            ' opens with a comma. That is not valid SQL, so ExecuteNonQuery throws
                            ' and the order lands in the Catch.
                            .Parameters.AddWithValue("@TxnID", _PurchaseOrder.TxnID)
                            insertSQLFields = insertSQLFields & "TxnID"
                            insertSQLValues = insertSQLValues & "@TxnID"
                        End If
                        If _PurchaseOrder.TimeCreated <> "" Then
                            ' In the INSERT, an empty TimeCreated simply leaves the column out. No
                            ' comma cleanup is needed here because TxnID, not TimeCreated, opens
                            ' the list.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_PurchaseOrder.TimeCreated))
                            insertSQLFields = insertSQLFields & ",TimeCreated"
                            insertSQLValues = insertSQLValues & ",@TimeCreated"
                        End If
                        If _PurchaseOrder.TimeModified <> "" Then
                            ' TimeModified is inserted only when present. With TxnID and
                            ' TimeCreated also filled, it is the third column and the third
                            ' parameter.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_PurchaseOrder.TimeModified))
                            insertSQLFields = insertSQLFields & ",TimeModified"
                            insertSQLValues = insertSQLValues & ",@TimeModified"
                        End If
                        If _PurchaseOrder.EditSequence <> "" Then
                            ' EditSequence is inserted as text. With the three fields before it
                            ' all filled, it is the fourth column and the fourth parameter.
                            .Parameters.AddWithValue("@EditSequence", _PurchaseOrder.EditSequence)
                            insertSQLFields = insertSQLFields & ",EditSequence"
                            insertSQLValues = insertSQLValues & ",@EditSequence"
                        End If
                        If _PurchaseOrder.TxnNumber <> "" Then
                            ' The same Integer.Parse rule as in the UPDATE applies. A TxnNumber
                            ' that fails to parse stops the INSERT before anything is written for
                            ' the order.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_PurchaseOrder.TxnNumber))
                            insertSQLFields = insertSQLFields & ",TxnNumber"
                            insertSQLValues = insertSQLValues & ",@TxnNumber"

                        End If
                        ' Here an empty vendor reference is left out of the statement, while the
                        ' UPDATE path binds DBNull for the same blank input. The two paths can
                        ' therefore store different values for a blank field when the table
                        ' defines a default for that column.
                        If _PurchaseOrder.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", _PurchaseOrder.VendorRef_ListID)
                            insertSQLFields = insertSQLFields & ",VendorRef_ListID"
                            insertSQLValues = insertSQLValues & ",@VendorRef_ListID"
                        End If
                        If _PurchaseOrder.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", _PurchaseOrder.VendorRef_FullName)
                            insertSQLFields = insertSQLFields & ",VendorRef_FullName"
                            insertSQLValues = insertSQLValues & ",@VendorRef_FullName"
                        End If
                        ' Each reference column is listed only when filled, so the length of the
                        ' column list varies from order to order. Two orders in the same run can
                        ' produce different INSERT texts.
                        If _PurchaseOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _PurchaseOrder.ClassRef_ListID)
                            insertSQLFields = insertSQLFields & ",ClassRef_ListID"
                            insertSQLValues = insertSQLValues & ",@ClassRef_ListID"
                        End If
                        If _PurchaseOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _PurchaseOrder.ClassRef_FullName)
                            insertSQLFields = insertSQLFields & ",ClassRef_FullName"
                            insertSQLValues = insertSQLValues & ",@ClassRef_FullName"
                        End If
                        If _PurchaseOrder.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", _PurchaseOrder.InvSiteRef_ListID)
                            insertSQLFields = insertSQLFields & ",InvSiteRef_ListID"
                            insertSQLValues = insertSQLValues & ",@InvSiteRef_ListID"
                        End If
                        If _PurchaseOrder.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", _PurchaseOrder.InvSiteRef_FullName)
                            insertSQLFields = insertSQLFields & ",InvSiteRef_FullName"
                            insertSQLValues = insertSQLValues & ",@InvSiteRef_FullName"
                        End If
                        If _PurchaseOrder.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", _PurchaseOrder.InvSiteLocRef_ListID)
                            insertSQLFields = insertSQLFields & ",InvSiteLocRef_ListID"
                            insertSQLValues = insertSQLValues & ",@InvSiteLocRef_ListID"
                        End If
                        If _PurchaseOrder.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", _PurchaseOrder.InvSiteLocRef_FullName)
                            insertSQLFields = insertSQLFields & ",InvSiteLocRef_FullName"
                            insertSQLValues = insertSQLValues & ",@InvSiteLocRef_FullName"
                        End If
                        If _PurchaseOrder.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", _PurchaseOrder.ShipToEntityRef_ListID)
                            insertSQLFields = insertSQLFields & ",ShipToEntityRef_ListID"
                            insertSQLValues = insertSQLValues & ",@ShipToEntityRef_ListID"
                        End If
                        If _PurchaseOrder.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", _PurchaseOrder.ShipToEntityRef_FullName)
                            insertSQLFields = insertSQLFields & ",ShipToEntityRef_FullName"
                            insertSQLValues = insertSQLValues & ",@ShipToEntityRef_FullName"
                        End If
                        If _PurchaseOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _PurchaseOrder.TemplateRef_ListID)
                            insertSQLFields = insertSQLFields & ",TemplateRef_ListID"
                            insertSQLValues = insertSQLValues & ",@TemplateRef_ListID"
                        End If
                        If _PurchaseOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _PurchaseOrder.TemplateRef_FullName)
                            insertSQLFields = insertSQLFields & ",TemplateRef_FullName"
                            insertSQLValues = insertSQLValues & ",@TemplateRef_FullName"
                        End If
                        ' TxnDate uses Convert.ToDateTime under the current culture, exactly as in
                        ' the UPDATE. A failure here means neither the main row nor this order's
                        ' child totals are recorded.
                        If _PurchaseOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_PurchaseOrder.TxnDate))
                            insertSQLFields = insertSQLFields & ",TxnDate"
                            insertSQLValues = insertSQLValues & ",@TxnDate"
                        End If
                        ' RefNumber is listed only when present on insert, whereas the UPDATE
                        ' always names it.
                        If _PurchaseOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _PurchaseOrder.RefNumber)
                            insertSQLFields = insertSQLFields & ",RefNumber"
                            insertSQLValues = insertSQLValues & ",@RefNumber"
                        End If
                        ' Vendor address parts are each optional on insert. With only Addr1 and
                        ' City filled, the column list gains ",VendorAddress_Addr1" and
                        ' ",VendorAddress_City" and nothing for the other eight parts.
                        If _PurchaseOrder.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", _PurchaseOrder.VendorAddress_Addr1)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Addr1"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Addr1"
                        End If
                        If _PurchaseOrder.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", _PurchaseOrder.VendorAddress_Addr2)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Addr2"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Addr2"
                        End If
                        If _PurchaseOrder.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", _PurchaseOrder.VendorAddress_Addr3)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Addr3"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Addr3"
                        End If
                        If _PurchaseOrder.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", _PurchaseOrder.VendorAddress_Addr4)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Addr4"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Addr4"
                        End If
                        If _PurchaseOrder.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", _PurchaseOrder.VendorAddress_Addr5)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Addr5"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Addr5"
                        End If
                        If _PurchaseOrder.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", _PurchaseOrder.VendorAddress_City)
                            insertSQLFields = insertSQLFields & ",VendorAddress_City"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_City"
                        End If
                        If _PurchaseOrder.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", _PurchaseOrder.VendorAddress_State)
                            insertSQLFields = insertSQLFields & ",VendorAddress_State"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_State"
                        End If
                        If _PurchaseOrder.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", _PurchaseOrder.VendorAddress_PostalCode)
                            insertSQLFields = insertSQLFields & ",VendorAddress_PostalCode"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_PostalCode"
                        End If
                        If _PurchaseOrder.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", _PurchaseOrder.VendorAddress_Country)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Country"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Country"
                        End If
                        If _PurchaseOrder.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", _PurchaseOrder.VendorAddress_Note)
                            insertSQLFields = insertSQLFields & ",VendorAddress_Note"
                            insertSQLValues = insertSQLValues & ",@VendorAddress_Note"
                        End If
                        ' Ship address parts follow the same rule as the vendor address: one
                        ' column and one placeholder for each filled value, and nothing for an
                        ' empty one.
                        If _PurchaseOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _PurchaseOrder.ShipAddress_Addr1)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Addr1"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Addr1"
                        End If
                        If _PurchaseOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _PurchaseOrder.ShipAddress_Addr2)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Addr2"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Addr2"
                        End If
                        If _PurchaseOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _PurchaseOrder.ShipAddress_Addr3)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Addr3"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Addr3"
                        End If
                        If _PurchaseOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _PurchaseOrder.ShipAddress_Addr4)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Addr4"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Addr4"
                        End If
                        If _PurchaseOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _PurchaseOrder.ShipAddress_Addr5)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Addr5"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Addr5"
                        End If
                        If _PurchaseOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _PurchaseOrder.ShipAddress_City)
                            insertSQLFields = insertSQLFields & ",ShipAddress_City"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_City"
                        End If
                        If _PurchaseOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _PurchaseOrder.ShipAddress_State)
                            insertSQLFields = insertSQLFields & ",ShipAddress_State"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_State"
                        End If
                        If _PurchaseOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _PurchaseOrder.ShipAddress_PostalCode)
                            insertSQLFields = insertSQLFields & ",ShipAddress_PostalCode"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_PostalCode"
                        End If
                        If _PurchaseOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _PurchaseOrder.ShipAddress_Country)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Country"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Country"
                        End If
                        If _PurchaseOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _PurchaseOrder.ShipAddress_Note)
                            insertSQLFields = insertSQLFields & ",ShipAddress_Note"
                            insertSQLValues = insertSQLValues & ",@ShipAddress_Note"
                        End If
                        If _PurchaseOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _PurchaseOrder.TermsRef_ListID)
                            insertSQLFields = insertSQLFields & ",TermsRef_ListID"
                            insertSQLValues = insertSQLValues & ",@TermsRef_ListID"
                        End If
                        If _PurchaseOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _PurchaseOrder.TermsRef_FullName)
                            insertSQLFields = insertSQLFields & ",TermsRef_FullName"
                            insertSQLValues = insertSQLValues & ",@TermsRef_FullName"
                        End If
                        If _PurchaseOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_PurchaseOrder.DueDate))
                            insertSQLFields = insertSQLFields & ",DueDate"
                            insertSQLValues = insertSQLValues & ",@DueDate"
                        End If
                        If _PurchaseOrder.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(_PurchaseOrder.ExpectedDate))
                            insertSQLFields = insertSQLFields & ",ExpectedDate"
                            insertSQLValues = insertSQLValues & ",@ExpectedDate"
                        End If
                        If _PurchaseOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _PurchaseOrder.ShipMethodRef_ListID)
                            insertSQLFields = insertSQLFields & ",ShipMethodRef_ListID"
                            insertSQLValues = insertSQLValues & ",@ShipMethodRef_ListID"
                        End If
                        If _PurchaseOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _PurchaseOrder.ShipMethodRef_FullName)
                            insertSQLFields = insertSQLFields & ",ShipMethodRef_FullName"
                            insertSQLValues = insertSQLValues & ",@ShipMethodRef_FullName"
                        End If
                        If _PurchaseOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", _PurchaseOrder.FOB)
                            insertSQLFields = insertSQLFields & ",FOB"
                            insertSQLValues = insertSQLValues & ",@FOB"
                        End If
                        ' TotalAmount is converted to Decimal before it is listed. An amount that
                        ' cannot be parsed means no INSERT at all for the order.
                        If _PurchaseOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_PurchaseOrder.TotalAmount))
                            insertSQLFields = insertSQLFields & ",TotalAmount"
                            insertSQLValues = insertSQLValues & ",@TotalAmount"
                        End If
                        If _PurchaseOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _PurchaseOrder.CurrencyRef_ListID)
                            insertSQLFields = insertSQLFields & ",CurrencyRef_ListID"
                            insertSQLValues = insertSQLValues & ",@CurrencyRef_ListID"
                        End If
                        If _PurchaseOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _PurchaseOrder.CurrencyRef_FullName)
                            insertSQLFields = insertSQLFields & ",CurrencyRef_FullName"
                            insertSQLValues = insertSQLValues & ",@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate and TotalAmountInHomeCurrency are separate Decimal
                        ' conversions, and either one failing abandons the whole order.
                        If _PurchaseOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_PurchaseOrder.ExchangeRate))
                            insertSQLFields = insertSQLFields & ",ExchangeRate"
                            insertSQLValues = insertSQLValues & ",@ExchangeRate"
                        End If
                        If _PurchaseOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_PurchaseOrder.TotalAmountInHomeCurrency))
                            insertSQLFields = insertSQLFields & ",TotalAmountInHomeCurrency"
                            insertSQLValues = insertSQLValues & ",@TotalAmountInHomeCurrency"
                        End If
                        ' Memo is listed as [Memo] with the differently named @FooMemo
                        ' placeholder. The pairing works because the column and the placeholder
                        ' are appended at the same position.
                        If _PurchaseOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _PurchaseOrder.Memo)
                            insertSQLFields = insertSQLFields & ",[Memo]"
                            insertSQLValues = insertSQLValues & ",@FooMemo"
                        End If
                        If _PurchaseOrder.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", _PurchaseOrder.VendorMsg)
                            insertSQLFields = insertSQLFields & ",VendorMsg"
                            insertSQLValues = insertSQLValues & ",@VendorMsg"
                        End If
                        ' Each flag becomes a Boolean parameter. The original text is not stored,
                        ' so "TRUE" and "true" end up as the same stored value.
                        If _PurchaseOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_PurchaseOrder.IsToBePrinted))
                            insertSQLFields = insertSQLFields & ",IsToBePrinted"
                            insertSQLValues = insertSQLValues & ",@IsToBePrinted"
                        End If
                        If _PurchaseOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_PurchaseOrder.IsToBeEmailed))
                            insertSQLFields = insertSQLFields & ",IsToBeEmailed"
                            insertSQLValues = insertSQLValues & ",@IsToBeEmailed"
                        End If
                        If _PurchaseOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_PurchaseOrder.IsTaxIncluded))
                            insertSQLFields = insertSQLFields & ",IsTaxIncluded"
                            insertSQLValues = insertSQLValues & ",@IsTaxIncluded"
                        End If
                        If _PurchaseOrder.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _PurchaseOrder.SalesTaxCodeRef_ListID)
                            insertSQLFields = insertSQLFields & ",SalesTaxCodeRef_ListID"
                            insertSQLValues = insertSQLValues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If _PurchaseOrder.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _PurchaseOrder.SalesTaxCodeRef_FullName)
                            insertSQLFields = insertSQLFields & ",SalesTaxCodeRef_FullName"
                            insertSQLValues = insertSQLValues & ",@SalesTaxCodeRef_FullName"
                        End If
                        ' Other1 and Other2 are optional on insert, unlike the UPDATE, which
                        ' always names them.
                        If _PurchaseOrder.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", _PurchaseOrder.Other1)
                            insertSQLFields = insertSQLFields & ",Other1"
                            insertSQLValues = insertSQLValues & ",@Other1"
                        End If
                        If _PurchaseOrder.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", _PurchaseOrder.Other2)
                            insertSQLFields = insertSQLFields & ",Other2"
                            insertSQLValues = insertSQLValues & ",@Other2"
                        End If
                        If _PurchaseOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_PurchaseOrder.IsManuallyClosed))
                            insertSQLFields = insertSQLFields & ",IsManuallyClosed"
                            insertSQLValues = insertSQLValues & ",@IsManuallyClosed"
                        End If
                        If _PurchaseOrder.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(_PurchaseOrder.IsFullyReceived))
                            insertSQLFields = insertSQLFields & ",IsFullyReceived"
                            insertSQLValues = insertSQLValues & ",@IsFullyReceived"
                        End If
                        If _PurchaseOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _PurchaseOrder.ExternalGUID)
                            insertSQLFields = insertSQLFields & ",ExternalGUID"
                            insertSQLValues = insertSQLValues & ",@ExternalGUID"
                        End If
                        ' Unlike the other optional fields of the INSERT, CustomField1 to
                        ' CustomField15 are always listed, written as DBNull when empty. Every
                        ' insert therefore names all fifteen columns, and the purchaseorder table
                        ' must have them all or the insert fails for every order.
                        If _PurchaseOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _PurchaseOrder.CustomField1)
                        Else
                            ' DBNull is bound for an empty custom field so that its placeholder,
                            ' which is always appended, still has a value at its position in the
                            ' list.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column and placeholder appends sit outside the If/Else. That
                        ' placement is what puts all fifteen custom columns into every INSERT.
                        insertSQLFields = insertSQLFields & ",CustomField1"
                        insertSQLValues = insertSQLValues & ",@CustomField1"
                        If _PurchaseOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _PurchaseOrder.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField2"
                        insertSQLValues = insertSQLValues & ",@CustomField2"
                        If _PurchaseOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _PurchaseOrder.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField3"
                        insertSQLValues = insertSQLValues & ",@CustomField3"
                        If _PurchaseOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _PurchaseOrder.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField4"
                        insertSQLValues = insertSQLValues & ",@CustomField4"
                        If _PurchaseOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _PurchaseOrder.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField5"
                        insertSQLValues = insertSQLValues & ",@CustomField5"
                        If _PurchaseOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _PurchaseOrder.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField6"
                        insertSQLValues = insertSQLValues & ",@CustomField6"
                        If _PurchaseOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _PurchaseOrder.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField7"
                        insertSQLValues = insertSQLValues & ",@CustomField7"
                        If _PurchaseOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _PurchaseOrder.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField8"
                        insertSQLValues = insertSQLValues & ",@CustomField8"
                        If _PurchaseOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _PurchaseOrder.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField9"
                        insertSQLValues = insertSQLValues & ",@CustomField9"
                        If _PurchaseOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _PurchaseOrder.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField10"
                        insertSQLValues = insertSQLValues & ",@CustomField10"
                        If _PurchaseOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _PurchaseOrder.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField11"
                        insertSQLValues = insertSQLValues & ",@CustomField11"
                        If _PurchaseOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _PurchaseOrder.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField12"
                        insertSQLValues = insertSQLValues & ",@CustomField12"
                        If _PurchaseOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _PurchaseOrder.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField13"
                        insertSQLValues = insertSQLValues & ",@CustomField13"
                        If _PurchaseOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _PurchaseOrder.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField14"
                        insertSQLValues = insertSQLValues & ",@CustomField14"
                        If _PurchaseOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _PurchaseOrder.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        insertSQLFields = insertSQLFields & ",CustomField15"
                        insertSQLValues = insertSQLValues & ",@CustomField15"
                        ' UserData is the last optional column. An INSERT therefore holds between
                        ' 15 parameters, when only the custom fields are present, and 79, when
                        ' every field is filled.
                        If _PurchaseOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _PurchaseOrder.UserData)
                            insertSQLFields = insertSQLFields & ",UserData"
                            insertSQLValues = insertSQLValues & ",@UserData"
                        End If

                        ' Finish off the insert SQL
                        insertSQL = insertSQL & insertSQLFields & " ) VALUES ( " & insertSQLValues & " )"

                        ' Execute the insertSQL
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = insertSQL
                    End With
                    ' The INSERT runs here. If it throws, gRowsAdded stays unchanged and the Catch
                    ' logs the assembled statement.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted as added once the INSERT returns. An order that threw earlier in the
                    ' Try never reaches this line and is not counted.
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Update Progress
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These running totals are increased only for orders whose main row was written,
                ' because a failure above jumps to the Catch before reaching them. The child
                ' passes below still visit every order in the list, including those that failed
                ' here. The totals are the second argument passed to ChildRecordEvent.
                linkedTxnRowCount = linkedTxnRowCount + _PurchaseOrder.linkedTxnList.Count
                ' Count is read from each child list, so every order's three lists are expected to
                ' exist. A Nothing list would throw here after the main row was already written,
                ' and the order would then be logged as failed although its row is stored.
                purchaseOrderLineRetRowCount = purchaseOrderLineRetRowCount + _PurchaseOrder.purchaseOrderLineRetList.Count
                ' The group total is summed in the same way and is read only by the group pass.
                purchaseOrderLineGroupRetRowCount = purchaseOrderLineGroupRetRowCount + _PurchaseOrder.purchaseOrderLineGroupRetList.Count

            Catch ex As Exception
                ' The log carries the TxnID and the SQL text as far as it was built, but not the
                ' parameter values. Continue For moves on to the next order. When child tables are
                ' enabled, this order's children are still deleted and re-inserted by the passes
                ' below, even though its main row may be missing or out of date.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _PurchaseOrder.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                ' NewError receives TableNameQB, the stage name and the exception message. The SQL
                ' text and the TxnID go only to glog.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
                Continue For
            End Try
        Next

        ' check if want to populate subtables
        If gSupportSubTablesPopulate = True Then

            ' Populate LinkedTxn subtable

            For Each _PurchaseOrder As PurchaseOrder In _purchaseOrderList
                ' Orders with no linked transactions skip this block entirely, including the
                ' delete. Any linked transaction rows already stored for such an order therefore
                ' stay in the table.
                If _PurchaseOrder.linkedTxnList.Count > 0 Then
                    ' For an order that has linked transactions, its stored rows are deleted first
                    ' and then re-inserted one by one from this list. If an insert fails part way,
                    ' the delete has already happened and only the rows inserted before the
                    ' failure remain, because nothing wraps the delete and the inserts in a
                    ' transaction.
                    Try

                        ' The cancel check here runs only for orders that have linked
                        ' transactions, so orders with none are passed over without checking it.
                        If gCancel = True Then
                            ' Returning here also skips the line pass and the line-group pass,
                            ' because both run after this loop.
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Delete Child records
                        DeleteChildRecordFromDB("linkedtxnret", _PurchaseOrder.TxnID)
                        ' Update Progress
                        RaiseEvent ChildTableEvent("LinkedTxn")

                        ' This status text is raised once per order that has linked transactions,
                        ' after the delete call and before any row is inserted.
                        RaiseEvent StatusEvent("Sending to database: " & "LinkedTxn")

                        ' The per-row counter restarts at 1 for every order and is reported as the
                        ' first argument of ChildRecordEvent.
                        Dim linkedTxnCounter As Long = 0

                        ' Rows are inserted in list order. SeqNum values, when present, are stored
                        ' as given rather than recomputed from the position in the list.
                        For Each _LinkedTxn As LinkedTxn In _PurchaseOrder.linkedTxnList
                            linkedTxnCounter = linkedTxnCounter + 1
                            ' Update Progress
                            RaiseEvent ChildRecordEvent(linkedTxnCounter, linkedTxnRowCount)

                            ' Reset before each row, because the lists are shared with the main
                            ' INSERT and with the previous row.
                            insertSQLFields = ""
                            insertSQLValues = ""

                            ' The same builder rules hold as for the main INSERT. TxnID is the
                            ' only field without a leading comma and must stay first. Each field's
                            ' AddWithValue, column append and value append must stay together,
                            ' because parameters bind by position.
                            insertSQL = "INSERT INTO linkedtxnret ( "
                            ' A new command is created for each row, so parameters from one row
                            ' can never carry over into the next.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' Good practise to have valid fields
                                If _LinkedTxn.TxnID <> "" Then
                                    ' This is the linked transaction's own TxnID field. The
                                    ' purchase order's TxnID is not written into this row by this
                                    ' code; only the fields of _LinkedTxn are.
                                    .Parameters.AddWithValue("@TxnID", _LinkedTxn.TxnID)
                                    insertSQLFields = insertSQLFields & "TxnID"
                                    insertSQLValues = insertSQLValues & "@TxnID"
                                End If
                                ' TxnType is stored as the text received. LinkType further down is
                                ' handled the same way.
                                If _LinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", _LinkedTxn.TxnType)
                                    insertSQLFields = insertSQLFields & ",TxnType"
                                    insertSQLValues = insertSQLValues & ",@TxnType"
                                End If
                                ' The linked TxnDate parses with the current culture, like the
                                ' parent's dates. A failure here ends this order's linked pass.
                                If _LinkedTxn.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_LinkedTxn.TxnDate))
                                    insertSQLFields = insertSQLFields & ",TxnDate"
                                    insertSQLValues = insertSQLValues & ",@TxnDate"
                                End If
                                If _LinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _LinkedTxn.RefNumber)
                                    insertSQLFields = insertSQLFields & ",RefNumber"
                                    insertSQLValues = insertSQLValues & ",@RefNumber"
                                End If
                                If _LinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _LinkedTxn.LinkType)
                                    insertSQLFields = insertSQLFields & ",LinkType"
                                    insertSQLValues = insertSQLValues & ",@LinkType"
                                End If
                                If _LinkedTxn.Amount <> "" Then
                                    ' Amount goes through Convert.ToDecimal with the current
                                    ' culture. A value that fails to parse ends this order's
                                    ' linked transaction pass at the Catch, after the order's old
                                    ' rows were already deleted.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_LinkedTxn.Amount))
                                    insertSQLFields = insertSQLFields & ",Amount"
                                    insertSQLValues = insertSQLValues & ",@Amount"
                                End If
                                ' PARENT_IDKEY is copied as text from the linked transaction
                                ' object. This method neither sets it nor checks it.
                                If _LinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _LinkedTxn.PARENT_IDKEY)
                                    insertSQLFields = insertSQLFields & ",PARENT_IDKEY"
                                    insertSQLValues = insertSQLValues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 stands for "not set", and such rows are inserted
                                ' without a SeqNum column. Any other value, including 0, is
                                ' written in its string form.
                                If _LinkedTxn.SeqNum <> -1 Then
                                    ' SeqNum.ToString turns 0 into "0" and 7 into "7", so the
                                    ' parameter is typed as text whatever the column's type is.
                                    .Parameters.AddWithValue("@SeqNum", _LinkedTxn.SeqNum.ToString)
                                    insertSQLFields = insertSQLFields & ",SeqNum"
                                    insertSQLValues = insertSQLValues & ",@SeqNum"
                                End If
                                ' Finish off the insert SQL
                                insertSQL = insertSQL & insertSQLFields & " ) VALUES ( " & insertSQLValues & " )"

                                ' Execute the insertSQL
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                ' The finished text is set only after all appends. For a row with
                                ' TxnID, TxnType and Amount filled, it reads "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )".
                                .CommandText = insertSQL
                            End With
                            ' Each row is sent as its own INSERT with its own command, so a
                            ' failure stops at the failing row, and every row before it in this
                            ' order is already stored.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        ' Update Progress
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failing linked transaction ends this order's pass. Its remaining rows
                        ' are not written, and the loop continues with the next order. The logged
                        ' SQL is the statement of the row that failed, as far as it was built.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _PurchaseOrder.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                        ' NewError gets the same arguments as in the main Catch, so entries for
                        ' the main row and for child rows look alike there. Only the glog text,
                        ' with its SQL, shows which table failed.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                        Continue For
                    End Try
                End If
            Next

            ' Populate PurchaseOrderLineRet subtable

            For Each _PurchaseOrder As PurchaseOrder In _purchaseOrderList
                ' As with linked transactions, an order with no lines skips both the delete and
                ' the inserts, so any line rows already stored for it remain.
                If _PurchaseOrder.purchaseOrderLineRetList.Count > 0 Then
                    ' The order's stored lines are deleted by TxnID and then re-inserted from this
                    ' list. A failure part way leaves the earlier lines inserted and the rest
                    ' missing.
                    Try

                        ' Checked once per order that has lines. Returning here skips the rest of
                        ' this pass and the whole line-group pass.
                        If gCancel = True Then
                            ' Because the check sits inside the per-order Try, a cancel set
                            ' between orders is noticed only at the next order that has lines.
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Delete Child records
                        DeleteChildRecordFromDB("purchaseorderlineret", _PurchaseOrder.TxnID)
                        ' Update Progress
                        RaiseEvent ChildTableEvent("PurchaseOrderLineRet")

                        ' The status text names the line table. A listener sees it once per order
                        ' that has lines, not once per line.
                        RaiseEvent StatusEvent("Sending to database: " & "PurchaseOrderLineRet")

                        Dim purchaseOrderLineRetCounter As Long = 0

                        ' Each line's ChildRecordEvent is raised before its INSERT is built, so a
                        ' reported counter value does not mean that the row was stored.
                        For Each _PurchaseOrderLineRet As PurchaseOrderLineRet In _PurchaseOrder.purchaseOrderLineRetList
                            purchaseOrderLineRetCounter = purchaseOrderLineRetCounter + 1
                            ' Update Progress
                            RaiseEvent ChildRecordEvent(purchaseOrderLineRetCounter, purchaseOrderLineRetRowCount)

                            insertSQLFields = ""
                            insertSQLValues = ""

                            ' The same builder pattern as above applies: TxnLineID is the only
                            ' field without a leading comma and has to stay first. Every later
                            ' field prepends a comma and keeps its AddWithValue in step with its
                            ' placeholder.
                            insertSQL = "INSERT INTO purchaseorderlineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' Good practise to have valid fields
                                If _PurchaseOrderLineRet.TxnLineID <> "" Then
                                    ' TxnLineID opens the column list. A line with an empty
                                    ' TxnLineID produces a list that starts with a comma, so the
                                    ' INSERT throws and the remaining lines of this order are not
                                    ' written.
                                    .Parameters.AddWithValue("@TxnLineID", _PurchaseOrderLineRet.TxnLineID)
                                    insertSQLFields = insertSQLFields & "TxnLineID"
                                    insertSQLValues = insertSQLValues & "@TxnLineID"
                                End If
                                If _PurchaseOrderLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _PurchaseOrderLineRet.ItemRef_ListID)
                                    insertSQLFields = insertSQLFields & ",ItemRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@ItemRef_ListID"
                                End If
                                If _PurchaseOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _PurchaseOrderLineRet.ItemRef_FullName)
                                    insertSQLFields = insertSQLFields & ",ItemRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@ItemRef_FullName"
                                End If
                                ' ManufacturerPartNumber is kept as text, so part numbers with
                                ' letters, dashes or leading zeros are stored exactly as received.
                                If _PurchaseOrderLineRet.ManufacturerPartNumber <> "" Then
                                    .Parameters.AddWithValue("@ManufacturerPartNumber", _PurchaseOrderLineRet.ManufacturerPartNumber)
                                    insertSQLFields = insertSQLFields & ",ManufacturerPartNumber"
                                    insertSQLValues = insertSQLValues & ",@ManufacturerPartNumber"
                                End If
                                ' Desc is a reserved word in Access SQL (the sort keyword), so the
                                ' column has to be bracketed in the column list. The parameter
                                ' name differs from the column for the same reason as the Memo
                                ' field; only its position counts.
                                If _PurchaseOrderLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", _PurchaseOrderLineRet.Desc)
                                    insertSQLFields = insertSQLFields & ",[Desc]"
                                    insertSQLValues = insertSQLValues & ",@FooDesc"
                                End If
                                If _PurchaseOrderLineRet.Quantity <> "" Then
                                    ' Quantity, Amount, ReceivedQuantity and UnbilledQuantity are
                                    ' converted with Convert.ToDecimal under the current culture.
                                    ' A value that fails to parse sends the order to the Catch,
                                    ' and the lines after this one are not written.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_PurchaseOrderLineRet.Quantity))
                                    insertSQLFields = insertSQLFields & ",Quantity"
                                    insertSQLValues = insertSQLValues & ",@Quantity"
                                End If
                                ' UnitOfMeasure is text. The override unit set reference that
                                ' follows is a separate ListID and FullName pair, and each half is
                                ' optional.
                                If _PurchaseOrderLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _PurchaseOrderLineRet.UnitOfMeasure)
                                    insertSQLFields = insertSQLFields & ",UnitOfMeasure"
                                    insertSQLValues = insertSQLValues & ",@UnitOfMeasure"
                                End If
                                If _PurchaseOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _PurchaseOrderLineRet.OverrideUOMSetRef_ListID)
                                    insertSQLFields = insertSQLFields & ",OverrideUOMSetRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If _PurchaseOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _PurchaseOrderLineRet.OverrideUOMSetRef_FullName)
                                    insertSQLFields = insertSQLFields & ",OverrideUOMSetRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                If _PurchaseOrderLineRet.Rate <> "" Then
                                    ' A Rate containing "%" is passed as the text itself, so "10%"
                                    ' is stored as the string "10%". Any other Rate is converted
                                    ' to Decimal, so "12.50" becomes 12.50. The Rate column has to
                                    ' accept both forms. A Rate that has no "%" and is not a
                                    ' number throws here, and none of the remaining lines of this
                                    ' order are written.
                                    If _PurchaseOrderLineRet.Rate.Contains("%") = True Then
                                        ' Because the "%" test comes first, "10%" never reaches
                                        ' Convert.ToDecimal, which would throw on the percent
                                        ' sign.
                                        .Parameters.AddWithValue("@Rate", _PurchaseOrderLineRet.Rate)
                                    Else
                                        ' The numeric form is parsed under the current culture's
                                        ' number style, which allows surrounding white space and a
                                        ' leading sign. " 12.50 " is accepted where "." is the
                                        ' decimal separator.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_PurchaseOrderLineRet.Rate))
                                    End If
                                    ' Rate is appended after either branch, so there is one
                                    ' placeholder whichever type was bound.
                                    insertSQLFields = insertSQLFields & ",Rate"
                                    insertSQLValues = insertSQLValues & ",@Rate"
                                End If
                                If _PurchaseOrderLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _PurchaseOrderLineRet.ClassRef_ListID)
                                    insertSQLFields = insertSQLFields & ",ClassRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@ClassRef_ListID"
                                End If
                                If _PurchaseOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _PurchaseOrderLineRet.ClassRef_FullName)
                                    insertSQLFields = insertSQLFields & ",ClassRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@ClassRef_FullName"
                                End If
                                ' The line Amount is its own Decimal parse. This code does not
                                ' check it against Quantity or Rate.
                                If _PurchaseOrderLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_PurchaseOrderLineRet.Amount))
                                    insertSQLFields = insertSQLFields & ",Amount"
                                    insertSQLValues = insertSQLValues & ",@Amount"
                                End If
                                If _PurchaseOrderLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", _PurchaseOrderLineRet.CustomerRef_ListID)
                                    insertSQLFields = insertSQLFields & ",CustomerRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@CustomerRef_ListID"
                                End If
                                If _PurchaseOrderLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", _PurchaseOrderLineRet.CustomerRef_FullName)
                                    insertSQLFields = insertSQLFields & ",CustomerRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@CustomerRef_FullName"
                                End If
                                ' ServiceDate uses Convert.ToDateTime with the current culture,
                                ' and an unreadable date ends this order's line pass in the same
                                ' way.
                                If _PurchaseOrderLineRet.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(_PurchaseOrderLineRet.ServiceDate))
                                    insertSQLFields = insertSQLFields & ",ServiceDate"
                                    insertSQLValues = insertSQLValues & ",@ServiceDate"
                                End If
                                If _PurchaseOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _PurchaseOrderLineRet.SalesTaxCodeRef_ListID)
                                    insertSQLFields = insertSQLFields & ",SalesTaxCodeRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If _PurchaseOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _PurchaseOrderLineRet.SalesTaxCodeRef_FullName)
                                    insertSQLFields = insertSQLFields & ",SalesTaxCodeRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' ReceivedQuantity is a Decimal, so a fractional quantity such as
                                ' 2.5 is kept as it is.
                                If _PurchaseOrderLineRet.ReceivedQuantity <> "" Then
                                    .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(_PurchaseOrderLineRet.ReceivedQuantity))
                                    insertSQLFields = insertSQLFields & ",ReceivedQuantity"
                                    insertSQLValues = insertSQLValues & ",@ReceivedQuantity"
                                End If
                                ' IsBilled and IsManuallyClosed accept only "True" or "False" in
                                ' any case. Anything else throws and stops this order's line pass.
                                If _PurchaseOrderLineRet.IsBilled <> "" Then
                                    .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(_PurchaseOrderLineRet.IsBilled))
                                    insertSQLFields = insertSQLFields & ",IsBilled"
                                    insertSQLValues = insertSQLValues & ",@IsBilled"
                                End If
                                If _PurchaseOrderLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", _PurchaseOrderLineRet.Other1)
                                    insertSQLFields = insertSQLFields & ",Other1"
                                    insertSQLValues = insertSQLValues & ",@Other1"
                                End If
                                If _PurchaseOrderLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", _PurchaseOrderLineRet.Other2)
                                    insertSQLFields = insertSQLFields & ",Other2"
                                    insertSQLValues = insertSQLValues & ",@Other2"
                                End If
                                If _PurchaseOrderLineRet.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_PurchaseOrderLineRet.IsManuallyClosed))
                                    insertSQLFields = insertSQLFields & ",IsManuallyClosed"
                                    insertSQLValues = insertSQLValues & ",@IsManuallyClosed"
                                End If
                                ' UnbilledQuantity is parsed separately from ReceivedQuantity and
                                ' Quantity. No relation between the three is enforced here.
                                If _PurchaseOrderLineRet.UnbilledQuantity <> "" Then
                                    .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(_PurchaseOrderLineRet.UnbilledQuantity))
                                    insertSQLFields = insertSQLFields & ",UnbilledQuantity"
                                    insertSQLValues = insertSQLValues & ",@UnbilledQuantity"
                                End If
                                If _PurchaseOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _PurchaseOrderLineRet.InvSiteLocRef_ListID)
                                    insertSQLFields = insertSQLFields & ",InvSiteLocRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@InvSiteLocRef_ListID"
                                End If
                                If _PurchaseOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _PurchaseOrderLineRet.InvSiteLocRef_FullName)
                                    insertSQLFields = insertSQLFields & ",InvSiteLocRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@InvSiteLocRef_FullName"
                                End If
                                ' Unlike the purchaseorder INSERT, the custom fields of a line are
                                ' only listed when non-empty, so this table does not have to carry
                                ' all fifteen columns for lines that leave them blank.
                                If _PurchaseOrderLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _PurchaseOrderLineRet.CustomField1)
                                    insertSQLFields = insertSQLFields & ",CustomField1"
                                    insertSQLValues = insertSQLValues & ",@CustomField1"
                                End If
                                If _PurchaseOrderLineRet.CustomField2 <> "" Then
                                    ' Custom fields are appended in numeric order when filled. A
                                    ' line with only CustomField3 filled adds just ",CustomField3"
                                    ' to the columns and ",@CustomField3" to the values.
                                    .Parameters.AddWithValue("@CustomField2", _PurchaseOrderLineRet.CustomField2)
                                    insertSQLFields = insertSQLFields & ",CustomField2"
                                    insertSQLValues = insertSQLValues & ",@CustomField2"
                                End If
                                If _PurchaseOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _PurchaseOrderLineRet.CustomField3)
                                    insertSQLFields = insertSQLFields & ",CustomField3"
                                    insertSQLValues = insertSQLValues & ",@CustomField3"
                                End If
                                If _PurchaseOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _PurchaseOrderLineRet.CustomField4)
                                    insertSQLFields = insertSQLFields & ",CustomField4"
                                    insertSQLValues = insertSQLValues & ",@CustomField4"
                                End If
                                If _PurchaseOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _PurchaseOrderLineRet.CustomField5)
                                    insertSQLFields = insertSQLFields & ",CustomField5"
                                    insertSQLValues = insertSQLValues & ",@CustomField5"
                                End If
                                If _PurchaseOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _PurchaseOrderLineRet.CustomField6)
                                    insertSQLFields = insertSQLFields & ",CustomField6"
                                    insertSQLValues = insertSQLValues & ",@CustomField6"
                                End If
                                If _PurchaseOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _PurchaseOrderLineRet.CustomField7)
                                    insertSQLFields = insertSQLFields & ",CustomField7"
                                    insertSQLValues = insertSQLValues & ",@CustomField7"
                                End If
                                If _PurchaseOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _PurchaseOrderLineRet.CustomField8)
                                    insertSQLFields = insertSQLFields & ",CustomField8"
                                    insertSQLValues = insertSQLValues & ",@CustomField8"
                                End If
                                If _PurchaseOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _PurchaseOrderLineRet.CustomField9)
                                    insertSQLFields = insertSQLFields & ",CustomField9"
                                    insertSQLValues = insertSQLValues & ",@CustomField9"
                                End If
                                If _PurchaseOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _PurchaseOrderLineRet.CustomField10)
                                    insertSQLFields = insertSQLFields & ",CustomField10"
                                    insertSQLValues = insertSQLValues & ",@CustomField10"
                                End If
                                If _PurchaseOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _PurchaseOrderLineRet.CustomField11)
                                    insertSQLFields = insertSQLFields & ",CustomField11"
                                    insertSQLValues = insertSQLValues & ",@CustomField11"
                                End If
                                If _PurchaseOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _PurchaseOrderLineRet.CustomField12)
                                    insertSQLFields = insertSQLFields & ",CustomField12"
                                    insertSQLValues = insertSQLValues & ",@CustomField12"
                                End If
                                If _PurchaseOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _PurchaseOrderLineRet.CustomField13)
                                    insertSQLFields = insertSQLFields & ",CustomField13"
                                    insertSQLValues = insertSQLValues & ",@CustomField13"
                                End If
                                If _PurchaseOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _PurchaseOrderLineRet.CustomField14)
                                    insertSQLFields = insertSQLFields & ",CustomField14"
                                    insertSQLValues = insertSQLValues & ",@CustomField14"
                                End If
                                If _PurchaseOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _PurchaseOrderLineRet.CustomField15)
                                    insertSQLFields = insertSQLFields & ",CustomField15"
                                    insertSQLValues = insertSQLValues & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are copied as text from the
                                ' line object. This method does not fill them in.
                                If _PurchaseOrderLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _PurchaseOrderLineRet.PARENT_IDKEY)
                                    insertSQLFields = insertSQLFields & ",PARENT_IDKEY"
                                    insertSQLValues = insertSQLValues & ",@PARENT_IDKEY"
                                End If
                                If _PurchaseOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _PurchaseOrderLineRet.GroupPARENT_IDKEY)
                                    insertSQLFields = insertSQLFields & ",GroupPARENT_IDKEY"
                                    insertSQLValues = insertSQLValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 means "not set", and such lines are inserted without SeqNum.
                                ' Other values are written in their string form.
                                If _PurchaseOrderLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _PurchaseOrderLineRet.SeqNum.ToString)
                                    insertSQLFields = insertSQLFields & ",SeqNum"
                                    insertSQLValues = insertSQLValues & ",@SeqNum"
                                End If
                                ' Finish off the insert SQL
                                insertSQL = insertSQL & insertSQLFields & " ) VALUES ( " & insertSQLValues & " )"

                                ' Execute the insertSQL
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                ' For a line with TxnLineID, ItemRef_ListID and Quantity filled,
                                ' the text reads "INSERT INTO purchaseorderlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity )".
                                .CommandText = insertSQL
                            End With
                            ' Each line is its own INSERT. On failure, the lines before it are
                            ' kept and the remaining lines of this order are not written.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                        ' Update Progress
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs the failing statement and TxnID, then moves on to the next order's
                        ' lines.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _PurchaseOrder.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                        Continue For
                    End Try
                End If
            Next

            ' Populate PurchaseOrderLineGroupRet subtable

            For Each _PurchaseOrder As PurchaseOrder In _purchaseOrderList
                ' Orders without line groups skip this block, so their stored group rows are
                ' neither deleted nor replaced.
                If _PurchaseOrder.purchaseOrderLineGroupRetList.Count > 0 Then
                    ' The order's stored group rows are deleted by TxnID, and each group is then
                    ' inserted, followed by the line rows handled inside the group loop.
                    Try

                        ' Checked once per order that has groups. Returning here skips the rest of
                        ' the group pass, and rows already written stay.
                        If gCancel = True Then
                            ' A cancel here leaves this order's stored groups untouched, because
                            ' the delete call comes after the check. Groups written for earlier
                            ' orders stay.
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        ' Delete Child records
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", _PurchaseOrder.TxnID)
                        ' Update Progress
                        RaiseEvent ChildTableEvent("PurchaseOrderLineGroupRet")

                        ' Raised after the group delete call and before the first group row of
                        ' this order is inserted.
                        RaiseEvent StatusEvent("Sending to database: " & "PurchaseOrderLineGroupRet")

                        ' This counter starts at 0 for each order. It also increments for each
                        ' line inserted inside the group loop, not only for group rows.
                        Dim purchaseOrderLineGroupRetCounter As Long = 0

                        ' Groups are processed in list order. Each group row is inserted before
                        ' the line inserts that run for it.
                        For Each _PurchaseOrderLineGroupRet As PurchaseOrderLineGroupRet In _PurchaseOrder.purchaseOrderLineGroupRetList
                            purchaseOrderLineGroupRetCounter = purchaseOrderLineGroupRetCounter + 1
                            ' Update Progress
                            RaiseEvent ChildRecordEvent(purchaseOrderLineGroupRetCounter, purchaseOrderLineGroupRetRowCount)

                            insertSQLFields = ""
                            insertSQLValues = ""

                            ' TxnLineID is the only field without a leading comma and must stay
                            ' first. The parameter order must follow the column order, because
                            ' binding is positional.
                            insertSQL = "INSERT INTO purchaseorderlinegroupret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' Good practise to have valid fields
                                If _PurchaseOrderLineGroupRet.TxnLineID <> "" Then
                                    ' TxnLineID opens the group's column list. An empty TxnLineID
                                    ' leaves a leading comma, so the INSERT throws and no further
                                    ' groups of this order are written.
                                    .Parameters.AddWithValue("@TxnLineID", _PurchaseOrderLineGroupRet.TxnLineID)
                                    insertSQLFields = insertSQLFields & "TxnLineID"
                                    insertSQLValues = insertSQLValues & "@TxnLineID"
                                End If
                                If _PurchaseOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _PurchaseOrderLineGroupRet.ItemGroupRef_ListID)
                                    insertSQLFields = insertSQLFields & ",ItemGroupRef_ListID"
                                    insertSQLValues = insertSQLValues & ",@ItemGroupRef_ListID"
                                End If
                                If _PurchaseOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _PurchaseOrderLineGroupRet.ItemGroupRef_FullName)
                                    insertSQLFields = insertSQLFields & ",ItemGroupRef_FullName"
                                    insertSQLValues = insertSQLValues & ",@ItemGroupRef_FullName"
                                End If
                                ' Desc is bracketed because it is a reserved word in Access SQL,
                                ' in the same way as in the line table.
                                If _PurchaseOrderLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", _PurchaseOrderLineGroupRet.Desc)
                                    insertSQLFields = insertSQLFields & ",[Desc]"
                                    insertSQLValues = insertSQLValues & ",@FooDesc"
                                End If
                                If _PurchaseOrderLineGroupRet.Quantity <> "" Then
                                    ' Quantity and TotalAmount use Convert.ToDecimal with the
                                    ' current culture. A failure here ends this order's group
                                    ' pass, with earlier groups and their lines already stored.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_PurchaseOrderLineGroupRet.Quantity))
                                    insertSQLFields = insertSQLFields & ",Quantity"
                                    insertSQLValues = insertSQLValues & ",@Quantity"
                                End If
                                ' IsPrintItemsInGroup accepts only "True" or "False". Other text
                                ' throws and ends this order's group pass.
                                If _PurchaseOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(_PurchaseOrderLineGroupRet.IsPrintItemsInGroup))
                                    insertSQLFields = insertSQLFields & ",IsPrintItemsInGroup"
                                    insertSQLValues = insertSQLValues & ",@IsPrintItemsInGroup"
                                End If
                                ' The group's TotalAmount is its own Decimal parse. It is not
                                ' summed from the lines here.
                                If _PurchaseOrderLineGroupRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_PurchaseOrderLineGroupRet.TotalAmount))
                                    insertSQLFields = insertSQLFields & ",TotalAmount"
                                    insertSQLValues = insertSQLValues & ",@TotalAmount"
                                End If
                                ' The group ServiceDate parses with the current culture, the same
                                ' as the line ServiceDate.
                                If _PurchaseOrderLineGroupRet.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(_PurchaseOrderLineGroupRet.ServiceDate))
                                    insertSQLFields = insertSQLFields & ",ServiceDate"
                                    insertSQLValues = insertSQLValues & ",@ServiceDate"
                                End If
                                ' Custom fields for a group are conditional, as for lines: only
                                ' the filled ones are listed, in numeric order.
                                If _PurchaseOrderLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _PurchaseOrderLineGroupRet.CustomField1)
                                    insertSQLFields = insertSQLFields & ",CustomField1"
                                    insertSQLValues = insertSQLValues & ",@CustomField1"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _PurchaseOrderLineGroupRet.CustomField2)
                                    insertSQLFields = insertSQLFields & ",CustomField2"
                                    insertSQLValues = insertSQLValues & ",@CustomField2"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _PurchaseOrderLineGroupRet.CustomField3)
                                    insertSQLFields = insertSQLFields & ",CustomField3"
                                    insertSQLValues = insertSQLValues & ",@CustomField3"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _PurchaseOrderLineGroupRet.CustomField4)
                                    insertSQLFields = insertSQLFields & ",CustomField4"
                                    insertSQLValues = insertSQLValues & ",@CustomField4"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _PurchaseOrderLineGroupRet.CustomField5)
                                    insertSQLFields = insertSQLFields & ",CustomField5"
                                    insertSQLValues = insertSQLValues & ",@CustomField5"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _PurchaseOrderLineGroupRet.CustomField6)
                                    insertSQLFields = insertSQLFields & ",CustomField6"
                                    insertSQLValues = insertSQLValues & ",@CustomField6"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _PurchaseOrderLineGroupRet.CustomField7)
                                    insertSQLFields = insertSQLFields & ",CustomField7"
                                    insertSQLValues = insertSQLValues & ",@CustomField7"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _PurchaseOrderLineGroupRet.CustomField8)
                                    insertSQLFields = insertSQLFields & ",CustomField8"
                                    insertSQLValues = insertSQLValues & ",@CustomField8"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _PurchaseOrderLineGroupRet.CustomField9)
                                    insertSQLFields = insertSQLFields & ",CustomField9"
                                    insertSQLValues = insertSQLValues & ",@CustomField9"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _PurchaseOrderLineGroupRet.CustomField10)
                                    insertSQLFields = insertSQLFields & ",CustomField10"
                                    insertSQLValues = insertSQLValues & ",@CustomField10"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _PurchaseOrderLineGroupRet.CustomField11)
                                    insertSQLFields = insertSQLFields & ",CustomField11"
                                    insertSQLValues = insertSQLValues & ",@CustomField11"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _PurchaseOrderLineGroupRet.CustomField12)
                                    insertSQLFields = insertSQLFields & ",CustomField12"
                                    insertSQLValues = insertSQLValues & ",@CustomField12"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _PurchaseOrderLineGroupRet.CustomField13)
                                    insertSQLFields = insertSQLFields & ",CustomField13"
                                    insertSQLValues = insertSQLValues & ",@CustomField13"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _PurchaseOrderLineGroupRet.CustomField14)
                                    insertSQLFields = insertSQLFields & ",CustomField14"
                                    insertSQLValues = insertSQLValues & ",@CustomField14"
                                End If
                                If _PurchaseOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _PurchaseOrderLineGroupRet.CustomField15)
                                    insertSQLFields = insertSQLFields & ",CustomField15"
                                    insertSQLValues = insertSQLValues & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY and GroupPARENT_IDKEY are copied from the group
                                ' object. This method does not set them.
                                If _PurchaseOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _PurchaseOrderLineGroupRet.PARENT_IDKEY)
                                    insertSQLFields = insertSQLFields & ",PARENT_IDKEY"
                                    insertSQLValues = insertSQLValues & ",@PARENT_IDKEY"
                                End If
                                If _PurchaseOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _PurchaseOrderLineGroupRet.GroupPARENT_IDKEY)
                                    insertSQLFields = insertSQLFields & ",GroupPARENT_IDKEY"
                                    insertSQLValues = insertSQLValues & ",@GroupPARENT_IDKEY"
                                End If
                                If _PurchaseOrderLineGroupRet.SeqNum <> -1 Then
                                    ' -1 means "not set". Here the SeqNum value itself is passed
                                    ' rather than its string form, as the other two child tables
                                    ' do.
                                    .Parameters.AddWithValue("@SeqNum", _PurchaseOrderLineGroupRet.SeqNum)
                                    insertSQLFields = insertSQLFields & ",SeqNum"
                                    insertSQLValues = insertSQLValues & ",@SeqNum"
                                End If
                                ' Finish off the insert SQL
                                insertSQL = insertSQL & insertSQLFields & " ) VALUES ( " & insertSQLValues & " )"

                                ' Execute the insertSQL
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                ' For a group with TxnLineID, ItemGroupRef_ListID and Quantity
                                ' filled, the text reads "INSERT INTO purchaseorderlinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@Quantity )".
                                .CommandText = insertSQL
                            End With
                            ' The group row is written before the line deletion and inserts that
                            ' follow for it, so a failure in those lines leaves the group row in
                            ' place.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                            ' Called once per group, keyed on the group's TxnLineID rather than on
                            ' the order's TxnID, before the line inserts below run for that group.
                            DeleteChildGroupRecordFromDB("purchaseorderlineret", _PurchaseOrderLineGroupRet.TxnLineID)

                            ' Populate PurchaseOrderLineRet subtable
                            For Each _PurchaseOrderLineRet As PurchaseOrderLineRet In _PurchaseOrder.purchaseOrderLineRetList
                                ' The same counter numbers group rows and line rows together for
                                ' this order. The total passed beside it in the event is the line
                                ' total, not the group total.
                                purchaseOrderLineGroupRetCounter = purchaseOrderLineGroupRetCounter + 1
                                ' Update Progress
                                RaiseEvent ChildRecordEvent(purchaseOrderLineGroupRetCounter, purchaseOrderLineRetRowCount)

                                ' Reset before each line so that no text from the group row or
                                ' from the previous line carries over.
                                insertSQLFields = ""
                                insertSQLValues = ""

                                ' This builder repeats the line INSERT of the line pass column for
                                ' column. A column added to or removed from purchaseorderlineret
                                ' has to be changed in both places, keeping the same order of
                                ' AddWithValue and placeholder appends in each.
                                insertSQL = "INSERT INTO purchaseorderlineret ( "
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    ' Good practise to have valid fields
                                    If _PurchaseOrderLineRet.TxnLineID <> "" Then
                                        ' As in the line pass, an empty TxnLineID here makes the
                                        ' column list start with a comma, and the INSERT throws.
                                        .Parameters.AddWithValue("@TxnLineID", _PurchaseOrderLineRet.TxnLineID)
                                        insertSQLFields = insertSQLFields & "TxnLineID"
                                        insertSQLValues = insertSQLValues & "@TxnLineID"
                                    End If
                                    If _PurchaseOrderLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", _PurchaseOrderLineRet.ItemRef_ListID)
                                        insertSQLFields = insertSQLFields & ",ItemRef_ListID"
                                        insertSQLValues = insertSQLValues & ",@ItemRef_ListID"
                                    End If
                                    If _PurchaseOrderLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", _PurchaseOrderLineRet.ItemRef_FullName)
                                        insertSQLFields = insertSQLFields & ",ItemRef_FullName"
                                        insertSQLValues = insertSQLValues & ",@ItemRef_FullName"
                                    End If
                                    If _PurchaseOrderLineRet.ManufacturerPartNumber <> "" Then
                                        .Parameters.AddWithValue("@ManufacturerPartNumber", _PurchaseOrderLineRet.ManufacturerPartNumber)
                                        insertSQLFields = insertSQLFields & ",ManufacturerPartNumber"
                                        insertSQLValues = insertSQLValues & ",@ManufacturerPartNumber"
                                    End If
                                    ' The bracketed [Desc] column and the @FooDesc placeholder are
                                    ' paired by position, exactly as in the line pass.
                                    If _PurchaseOrderLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", _PurchaseOrderLineRet.Desc)
                                        insertSQLFields = insertSQLFields & ",[Desc]"
                                        insertSQLValues = insertSQLValues & ",@FooDesc"
                                    End If
                                    If _PurchaseOrderLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_PurchaseOrderLineRet.Quantity))
                                        insertSQLFields = insertSQLFields & ",Quantity"
                                        insertSQLValues = insertSQLValues & ",@Quantity"
                                    End If
                                    If _PurchaseOrderLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", _PurchaseOrderLineRet.UnitOfMeasure)
                                        insertSQLFields = insertSQLFields & ",UnitOfMeasure"
                                        insertSQLValues = insertSQLValues & ",@UnitOfMeasure"
                                    End If
                                    If _PurchaseOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _PurchaseOrderLineRet.OverrideUOMSetRef_ListID)
                                        insertSQLFields = insertSQLFields & ",OverrideUOMSetRef_ListID"
                                        insertSQLValues = insertSQLValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If _PurchaseOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _PurchaseOrderLineRet.OverrideUOMSetRef_FullName)
                                        insertSQLFields = insertSQLFields & ",OverrideUOMSetRef_FullName"
                                        insertSQLValues = insertSQLValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' The same Rate rule holds as in the line pass: text
                                    ' containing "%" is stored as typed, and anything else must
                                    ' parse as Decimal under the current culture or the order's
                                    ' group pass stops here.
                                    If _PurchaseOrderLineRet.Rate <> "" Then
                                        If _PurchaseOrderLineRet.Rate.Contains("%") = True Then
                                            .Parameters.AddWithValue("@Rate", _PurchaseOrderLineRet.Rate)
                                        Else
                                            .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_PurchaseOrderLineRet.Rate))
                                        End If
                                        insertSQLFields = insertSQLFields & ",Rate"
                                        insertSQLValues = insertSQLValues & ",@Rate"
                                    End If
                                    If _PurchaseOrderLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", _PurchaseOrderLineRet.ClassRef_ListID)
                                        insertSQLFields = insertSQLFields & ",ClassRef_ListID"
                                        insertSQLValues = insertSQLValues & ",@ClassRef_ListID"
                                    End If
                                    If _PurchaseOrderLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", _PurchaseOrderLineRet.ClassRef_FullName)
                                        insertSQLFields = insertSQLFields & ",ClassRef_FullName"
                                        insertSQLValues = insertSQLValues & ",@ClassRef_FullName"
                                    End If
                                    If _PurchaseOrderLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_PurchaseOrderLineRet.Amount))
                                        insertSQLFields = insertSQLFields & ",Amount"
                                        insertSQLValues = insertSQLValues & ",@Amount"
                                    End If
                                    If _PurchaseOrderLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", _PurchaseOrderLineRet.CustomerRef_ListID)
                                        insertSQLFields = insertSQLFields & ",CustomerRef_ListID"
                                        insertSQLValues = insertSQLValues & ",@CustomerRef_ListID"
                                    End If
                                    If _PurchaseOrderLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", _PurchaseOrderLineRet.CustomerRef_FullName)
                                        insertSQLFields = insertSQLFields & ",CustomerRef_FullName"
                                        insertSQLValues = insertSQLValues & ",@CustomerRef_FullName"
                                    End If
                                    ' ServiceDate parsing here matches the line pass. On a given
                                    ' machine, the same text succeeds or fails in both places.
                                    If _PurchaseOrderLineRet.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(_PurchaseOrderLineRet.ServiceDate))
                                        insertSQLFields = insertSQLFields & ",ServiceDate"
                                        insertSQLValues = insertSQLValues & ",@ServiceDate"
                                    End If
                                    If _PurchaseOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _PurchaseOrderLineRet.SalesTaxCodeRef_ListID)
                                        insertSQLFields = insertSQLFields & ",SalesTaxCodeRef_ListID"
                                        insertSQLValues = insertSQLValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If _PurchaseOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _PurchaseOrderLineRet.SalesTaxCodeRef_FullName)
                                        insertSQLFields = insertSQLFields & ",SalesTaxCodeRef_FullName"
                                        insertSQLValues = insertSQLValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If _PurchaseOrderLineRet.ReceivedQuantity <> "" Then
                                        .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(_PurchaseOrderLineRet.ReceivedQuantity))
                                        insertSQLFields = insertSQLFields & ",ReceivedQuantity"
                                        insertSQLValues = insertSQLValues & ",@ReceivedQuantity"
                                    End If
                                    If _PurchaseOrderLineRet.IsBilled <> "" Then
                                        .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(_PurchaseOrderLineRet.IsBilled))
                                        insertSQLFields = insertSQLFields & ",IsBilled"
                                        insertSQLValues = insertSQLValues & ",@IsBilled"
                                    End If
                                    If _PurchaseOrderLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", _PurchaseOrderLineRet.Other1)
                                        insertSQLFields = insertSQLFields & ",Other1"
                                        insertSQLValues = insertSQLValues & ",@Other1"
                                    End If
                                    If _PurchaseOrderLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", _PurchaseOrderLineRet.Other2)
                                        insertSQLFields = insertSQLFields & ",Other2"
                                        insertSQLValues = insertSQLValues & ",@Other2"
                                    End If
                                    If _PurchaseOrderLineRet.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_PurchaseOrderLineRet.IsManuallyClosed))
                                        insertSQLFields = insertSQLFields & ",IsManuallyClosed"
                                        insertSQLValues = insertSQLValues & ",@IsManuallyClosed"
                                    End If
                                    If _PurchaseOrderLineRet.UnbilledQuantity <> "" Then
                                        .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(_PurchaseOrderLineRet.UnbilledQuantity))
                                        insertSQLFields = insertSQLFields & ",UnbilledQuantity"
                                        insertSQLValues = insertSQLValues & ",@UnbilledQuantity"
                                    End If
                                    If _PurchaseOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _PurchaseOrderLineRet.InvSiteLocRef_ListID)
                                        insertSQLFields = insertSQLFields & ",InvSiteLocRef_ListID"
                                        insertSQLValues = insertSQLValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If _PurchaseOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _PurchaseOrderLineRet.InvSiteLocRef_FullName)
                                        insertSQLFields = insertSQLFields & ",InvSiteLocRef_FullName"
                                        insertSQLValues = insertSQLValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    ' Custom fields are conditional here too, listed in numeric
                                    ' order when filled.
                                    If _PurchaseOrderLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", _PurchaseOrderLineRet.CustomField1)
                                        insertSQLFields = insertSQLFields & ",CustomField1"
                                        insertSQLValues = insertSQLValues & ",@CustomField1"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", _PurchaseOrderLineRet.CustomField2)
                                        insertSQLFields = insertSQLFields & ",CustomField2"
                                        insertSQLValues = insertSQLValues & ",@CustomField2"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", _PurchaseOrderLineRet.CustomField3)
                                        insertSQLFields = insertSQLFields & ",CustomField3"
                                        insertSQLValues = insertSQLValues & ",@CustomField3"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", _PurchaseOrderLineRet.CustomField4)
                                        insertSQLFields = insertSQLFields & ",CustomField4"
                                        insertSQLValues = insertSQLValues & ",@CustomField4"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", _PurchaseOrderLineRet.CustomField5)
                                        insertSQLFields = insertSQLFields & ",CustomField5"
                                        insertSQLValues = insertSQLValues & ",@CustomField5"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", _PurchaseOrderLineRet.CustomField6)
                                        insertSQLFields = insertSQLFields & ",CustomField6"
                                        insertSQLValues = insertSQLValues & ",@CustomField6"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", _PurchaseOrderLineRet.CustomField7)
                                        insertSQLFields = insertSQLFields & ",CustomField7"
                                        insertSQLValues = insertSQLValues & ",@CustomField7"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", _PurchaseOrderLineRet.CustomField8)
                                        insertSQLFields = insertSQLFields & ",CustomField8"
                                        insertSQLValues = insertSQLValues & ",@CustomField8"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", _PurchaseOrderLineRet.CustomField9)
                                        insertSQLFields = insertSQLFields & ",CustomField9"
                                        insertSQLValues = insertSQLValues & ",@CustomField9"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", _PurchaseOrderLineRet.CustomField10)
                                        insertSQLFields = insertSQLFields & ",CustomField10"
                                        insertSQLValues = insertSQLValues & ",@CustomField10"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", _PurchaseOrderLineRet.CustomField11)
                                        insertSQLFields = insertSQLFields & ",CustomField11"
                                        insertSQLValues = insertSQLValues & ",@CustomField11"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", _PurchaseOrderLineRet.CustomField12)
                                        insertSQLFields = insertSQLFields & ",CustomField12"
                                        insertSQLValues = insertSQLValues & ",@CustomField12"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", _PurchaseOrderLineRet.CustomField13)
                                        insertSQLFields = insertSQLFields & ",CustomField13"
                                        insertSQLValues = insertSQLValues & ",@CustomField13"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", _PurchaseOrderLineRet.CustomField14)
                                        insertSQLFields = insertSQLFields & ",CustomField14"
                                        insertSQLValues = insertSQLValues & ",@CustomField14"
                                    End If
                                    If _PurchaseOrderLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", _PurchaseOrderLineRet.CustomField15)
                                        insertSQLFields = insertSQLFields & ",CustomField15"
                                        insertSQLValues = insertSQLValues & ",@CustomField15"
                                    End If
                                    ' The parent and group keys are taken from the line object as
                                    ' they are. This loop does not assign them.
                                    If _PurchaseOrderLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", _PurchaseOrderLineRet.PARENT_IDKEY)
                                        insertSQLFields = insertSQLFields & ",PARENT_IDKEY"
                                        insertSQLValues = insertSQLValues & ",@PARENT_IDKEY"
                                    End If
                                    If _PurchaseOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _PurchaseOrderLineRet.GroupPARENT_IDKEY)
                                        insertSQLFields = insertSQLFields & ",GroupPARENT_IDKEY"
                                        insertSQLValues = insertSQLValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 means "not set". Other values are written in their string
                                    ' form, matching the line pass.
                                    If _PurchaseOrderLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", _PurchaseOrderLineRet.SeqNum.ToString)
                                        insertSQLFields = insertSQLFields & ",SeqNum"
                                        insertSQLValues = insertSQLValues & ",@SeqNum"
                                    End If
                                    ' Finish off the insert SQL
                                    insertSQL = insertSQL & insertSQLFields & " ) VALUES ( " & insertSQLValues & " )"

                                    ' Execute the insertSQL
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = insertSQL
                                End With
                                ' Each of these inserts is its own command. A failure stops this
                                ' group and every group after it for this order, and the rows
                                ' written up to that point stay.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next

                        Next
                        ' Update Progress
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs the statement of the row that failed, whether a group row or a line
                        ' row, together with the TxnID. The loop then continues with the next
                        ' order's groups.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _PurchaseOrder.TxnID & ". " & insertSQL & " " & ex.Message, gMyName, False)
                        ' NewError is called with the same arguments as in the other Catch blocks.
                        ' The table that failed is visible only in the SQL text written to glog.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                        Continue For
                    End Try
                End If
            Next

        End If

    End Sub

#End Region

End Class
