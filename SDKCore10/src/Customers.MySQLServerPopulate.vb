Option Strict Off
Option Explicit On

'Imports Interop.QBFC10
Imports Enumerations
Imports MySql.Data.MySqlClient

Partial Public Class Customers


#Region "MySQL Functions"

    ''' <summary>
    ''' Writes every customer in _customerList to the customer table. A customer whose ListID is
    ''' already stored is updated, and any other customer is inserted. When
    ''' gSupportSubTablesPopulate is set, it then rewrites shiptoaddressret, additionalcontactret,
    ''' contactsret and additionalnotesret, each in its own pass over the same list. It uses the
    ''' connection in oConnMySQL and the shared commandMySQL field. A failure on one customer, or on
    ''' one customer's child list, is logged and passed to NewError, and the loop moves on to the
    ''' next customer. A cancel leaves the method at once, including any child passes not yet run.
    ''' </summary>
    Private Sub MySQLServerPopulate(_customerList As List(Of Customer))

        ' These four strings are shared by every branch and every pass. The Catch blocks log
        ' insertMySQL, so it should hold the statement being built when an error occurs.
        Dim queryMySQL As String = ""
        ' In the update path this string grows one SET item at a time, but in the insert path it
        ' holds only the prefix "INSERT INTO customer ( " until the column and value lists are
        ' joined at the very end. A conversion that throws while an insert is being built
        ' therefore leaves just that prefix for the Catch to log. A failed update logs every SET
        ' item added before the failing field.
        Dim insertMySQL As String = ""
        ' Column names for an INSERT collect here, separated by commas. It is emptied before each
        ' INSERT in every pass, customer and child alike, so names from the previous record never
        ' carry into the next statement. The update path never reads or writes it.
        Dim insertFieldsMySQL As String = ""
        ' Placeholders collect here in the same order as the names in insertFieldsMySQL, each
        ' being the column name with @ in front. For a customer with only ListID and Name set, the
        ' two strings begin as ListID,Name,CustomField1 and @ListID,@Name,@CustomField1, because
        ' the fifteen custom fields are listed whether or not they hold text.
        Dim insertValuesMySQL As String = ""
        ' This is declared outside the loop and assigned only by the existence check, so its value
        ' carries over from one customer to the next whenever the check is skipped. It is an
        ' Object because ExecuteScalar returns a boxed number. With Option Strict Off, the test
        ' below compares it late bound.
        Dim CustomerCount As Object = 0

        'counters for records and fields and errors
        Dim shipToAddressAmount As Long = 0
        ' These are running totals of child entries, used as the total in ChildRecordEvent.
        Dim additionalContactAmount As Long = 0
        ' Only the contacts themselves are counted here. The additional contacts nested under each
        ' contact are inserted in the contacts pass, but they add to no running total and raise no
        ' ChildRecordEvent of their own.
        Dim contactsAmount As Long = 0
        ' The four totals are complete before any child pass begins, because they are filled in
        ' the customer loop, which either finishes or leaves the method first. Each child pass
        ' therefore reports a fixed total from its very first event.
        Dim additionalNotesAmount As Long = 0

        '*****************************************************
        'POPULATE CUSTOMER
        '*****************************************************

        For Each CustomerItem As Customer In _customerList

            ' The Try covers one customer, from the existence check through the progress event and
            ' the child totals. An exception at any of those steps skips the remaining ones for
            ' that customer only, including adding its entries to the child totals. The child
            ' passes later still visit that customer.
            Try

                ' This is raised once per customer, ahead of the cancel check, so it still fires
                ' for a customer that a cancel then stops.
                RaiseEvent StatusEvent("Sending to database: Customer")

                'quit processing this response if cancel button was clicked

                If (gCancel = True) Then
                    ' Cancel is checked once per customer, before its existence query, so a
                    ' customer already being written is always finished. Exit Sub also skips every
                    ' child pass, so no child table is touched for any customer in the list.
                    RaiseEvent CancelEvent()
                    ' Nothing written before this point is undone here, because this method opens
                    ' no transaction and issues no rollback. gRowsAdded and gRowsUpdated keep the
                    ' counts of the customers already written, and RecordEvent is not raised for
                    ' the customer that was stopped.
                    Exit Sub
                End If

                'built query to test for record in db

                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' VB's Or evaluates all three tests, and the check runs when any of them
                    ' holds. Nothing in this method assigns the three settings. When the check
                    ' never runs, CustomerCount keeps its starting 0, so every customer takes the
                    ' INSERT path without the table being read. For example, with
                    ' gSupportUserDataField False, gTableHasRecords False and gAppendData holding
                    ' text, a customer already stored is sent an INSERT.
                    queryMySQL = "SELECT COUNT(*) FROM customer WHERE ListID = @ListID"
                    ' ListID is passed as a parameter, so its text is never spliced into the SQL.
                    commandMySQL = New MySqlCommand(queryMySQL, oConnMySQL)
                    ' AddWithValue takes the parameter type from the value, so ListID is sent as a
                    ' string. This command is used only for the count. Whichever branch follows
                    ' builds its own MySqlCommand and adds @ListID to it again when ListID has
                    ' text.
                    commandMySQL.Parameters.AddWithValue("@ListID", CustomerItem.ListID)
                    ' COUNT(*) always returns one row, so the result is a number and never empty.
                    CustomerCount = commandMySQL.ExecuteScalar()
                End If

                ' A count of 1 or more sends the record to UPDATE, and 0 sends it to INSERT.
                If CustomerCount > 0 Then

                    'record found in db, update existing record

                    insertMySQL = "UPDATE customer Set "

                    'for update we do not include the keys (ListID)
                    commandMySQL = New MySqlCommand

                    ' The SET text and the parameters are built in step. Every @name in the text
                    ' must match a parameter added here, and the text is assigned to the command
                    ' only at the end.
                    With commandMySQL


                        ' TimeCreated is the only SET item written without a leading comma, and
                        ' every item after it starts with one. The statement is valid only when
                        ' TimeCreated has text. Any item moved ahead of it must drop its comma,
                        ' and TimeCreated would then need one.
                        If CustomerItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture. Text it
                            ' cannot read throws, which abandons the whole statement for this
                            ' customer and ends in the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(CustomerItem.TimeCreated))
                            ' When TimeCreated is empty, the first item added afterwards starts
                            ' the SET list with a comma, as in UPDATE customer Set
                            ' ,TimeModified=@TimeModified. The Replace just before the WHERE
                            ' clause strips that comma. The SET list is never empty, because
                            ' ClassRef_ListID and the other always-written items are added
                            ' whatever the record holds.
                            insertMySQL = insertMySQL + "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified is read with the current culture, like TimeCreated.
                        ' DateTime.Parse in the LSData step also uses the current culture. A
                        ' non-empty timestamp that converts here therefore converts there too, and
                        ' one that fails here ends the record before that step is reached.
                        If CustomerItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(CustomerItem.TimeModified))
                            ' Every SET item from here on starts with its own comma, so no
                            ' separator is ever added afterwards. The only adjustment the
                            ' statement needs is removing that single leading comma when
                            ' TimeCreated is absent.
                            insertMySQL = insertMySQL + ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is passed through as text with no parsing, so whatever the
                        ' source holds is written. An empty value leaves the stored EditSequence
                        ' as it was.
                        If CustomerItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", CustomerItem.EditSequence)
                            insertMySQL = insertMySQL + ",EditSequence=@EditSequence"
                        End If

                        ' Name and FullName are each written only when they have text, so an empty
                        ' value leaves the stored column untouched rather than clearing it.
                        ' Nothing here derives FullName from Name or from the parent reference;
                        ' each is written as given.
                        If CustomerItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", CustomerItem.Name)
                            insertMySQL = insertMySQL + ",Name=@Name"
                        End If

                        If CustomerItem.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", CustomerItem.FullName)
                            insertMySQL = insertMySQL + ",FullName=@FullName"
                        End If

                        ' IsActive is left out of the statement when empty, so an update without
                        ' it keeps the stored active state. When present it is sent as a Boolean,
                        ' so "True", "true" and " TRUE " all reach the server as the same value.
                        If CustomerItem.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false", in any case and
                            ' with surrounding spaces ignored. Anything else, such as "1", throws,
                            ' and the record is logged instead of written.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(CustomerItem.IsActive))
                            insertMySQL = insertMySQL + ",IsActive=@IsActive"
                        End If

                        ' From here on, most columns are always part of the UPDATE, and an empty
                        ' source value sends NULL, which clears what the row held. The fields set
                        ' only inside their If are left out when empty, so their stored value
                        ' survives. These are the ones above plus Sublevel, the card expiry, name,
                        ' address and postal code, the job dates, JobDesc, ExternalGUID, UserData
                        ' and LSData.
                        If CustomerItem.ClassRef_ListID <> "" Then
                            ' Each reference is stored as two independent columns. The ListID and
                            ' FullName halves are tested separately, so a source holding only one
                            ' of them stores that one and clears the other. For example, an empty
                            ' ClassRef_ListID with ClassRef_FullName set gives NULL beside the
                            ' name.
                            .Parameters.AddWithValue("@ClassRef_ListID", CustomerItem.ClassRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which AddWithValue passes to the
                            ' server as SQL NULL. The parameter is still added, so the
                            ' @ClassRef_ListID placeholder appended below always has a value bound
                            ' to it.
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        ' This append sits after the If and Else, so the placeholder is in the
                        ' statement on both branches. It matches the single parameter, whichever
                        ' branch added it.
                        insertMySQL = insertMySQL + ",ClassRef_ListID=@ClassRef_ListID"

                        ' The FullName half is bound the same way, so a FullName that arrives
                        ' without its ListID still writes the name text on its own.
                        If CustomerItem.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", CustomerItem.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ClassRef_FullName=@ClassRef_FullName"

                        ' ParentRef follows the same two-column rule. An update whose source has
                        ' no parent data clears both stored parent columns, so a row that had a
                        ' parent reference before ends with NULL in both.
                        If CustomerItem.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", CustomerItem.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ParentRef_ListID=@ParentRef_ListID"

                        If CustomerItem.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", CustomerItem.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ParentRef_FullName=@ParentRef_FullName"

                        If CustomerItem.Sublevel <> "" Then
                            ' Int32.Parse throws on text that is not a whole number or that falls
                            ' outside the Int32 range, and the whole record then fails.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(CustomerItem.Sublevel))
                            ' Sublevel is left out when empty, so the stored level survives even
                            ' when the ParentRef pair above has just been cleared. A record with
                            ' no parent data and no Sublevel keeps its old Sublevel beside NULL
                            ' parent columns.
                            insertMySQL = insertMySQL + ",Sublevel=@Sublevel"
                        End If

                        ' From CompanyName through PrintAs, each name field follows the
                        ' clear-on-empty rule. A customer whose source no longer has a middle name
                        ' gets NULL in MiddleName rather than keeping the old one.
                        If CustomerItem.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", CustomerItem.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CompanyName=@CompanyName"

                        ' Salutation and Suffix are independent columns, each tested and cleared
                        ' on its own, so a source with a Suffix but no Salutation stores the
                        ' suffix beside NULL.
                        If CustomerItem.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", CustomerItem.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Salutation=@Salutation"

                        If CustomerItem.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", CustomerItem.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",FirstName=@FirstName"

                        If CustomerItem.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", CustomerItem.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",MiddleName=@MiddleName"

                        If CustomerItem.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", CustomerItem.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",LastName=@LastName"

                        If CustomerItem.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", CustomerItem.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Suffix=@Suffix"

                        ' PrintAs is written as its own column and is not built from the name
                        ' fields above. An empty PrintAs becomes NULL even when the name fields
                        ' have text.
                        If CustomerItem.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", CustomerItem.PrintAs)
                        Else
                            .Parameters.AddWithValue("@PrintAs", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",PrintAs=@PrintAs"

                        ' All five bill address lines are cleared when empty, so an address that
                        ' gets shorter loses its old trailing lines. A stored address of four
                        ' lines updated from a source with two ends with Addr3, Addr4 and Addr5
                        ' all NULL.
                        If CustomerItem.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", CustomerItem.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Addr1=@BillAddress_Addr1"

                        ' The lines do not shift up when an earlier one is empty. An empty Addr1
                        ' with text in Addr2 stores NULL in Addr1 and the text in Addr2, exactly
                        ' in the positions the source gave.
                        If CustomerItem.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", CustomerItem.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Addr2=@BillAddress_Addr2"

                        If CustomerItem.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", CustomerItem.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Addr3=@BillAddress_Addr3"

                        If CustomerItem.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", CustomerItem.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Addr4=@BillAddress_Addr4"

                        If CustomerItem.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", CustomerItem.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Addr5=@BillAddress_Addr5"

                        ' City, State and Country are separate text columns, with no check that
                        ' they agree with each other or with the postal code.
                        If CustomerItem.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", CustomerItem.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_City=@BillAddress_City"

                        If CustomerItem.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", CustomerItem.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_State=@BillAddress_State"

                        ' The postal code is passed as the source text, not as a number, so a
                        ' value such as 01234 keeps its leading zero in the parameter.
                        If CustomerItem.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", CustomerItem.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        If CustomerItem.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", CustomerItem.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Country=@BillAddress_Country"

                        ' BillAddress_Note is cleared when empty in the same way as the address
                        ' lines, so a note is kept only as long as the source still sends it.
                        If CustomerItem.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", CustomerItem.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",BillAddress_Note=@BillAddress_Note"

                        ' The ship address lines mirror the bill address block item for item and
                        ' are cleared the same way. This statement writes only the ship address
                        ' held on the customer row. The ship-to rows in shiptoaddressret are
                        ' handled by the first child pass.
                        If CustomerItem.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", CustomerItem.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If CustomerItem.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", CustomerItem.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If CustomerItem.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", CustomerItem.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If CustomerItem.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", CustomerItem.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If CustomerItem.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", CustomerItem.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If CustomerItem.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", CustomerItem.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_City=@ShipAddress_City"

                        If CustomerItem.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", CustomerItem.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_State=@ShipAddress_State"

                        If CustomerItem.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", CustomerItem.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If CustomerItem.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", CustomerItem.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Country=@ShipAddress_Country"

                        If CustomerItem.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", CustomerItem.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ShipAddress_Note=@ShipAddress_Note"

                        ' Phone and the other contact numbers below are stored as the text given,
                        ' with no format check. Each is cleared to NULL when the source value is
                        ' empty.
                        If CustomerItem.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", CustomerItem.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Phone=@Phone"

                        If CustomerItem.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", CustomerItem.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Mobile=@Mobile"

                        If CustomerItem.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", CustomerItem.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Pager=@Pager"

                        If CustomerItem.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", CustomerItem.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",AltPhone=@AltPhone"

                        If CustomerItem.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", CustomerItem.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Fax=@Fax"

                        ' Email is written as given, with no check on its form. The text reaches
                        ' the server through the parameter unchanged.
                        If CustomerItem.Email <> "" Then
                            .Parameters.AddWithValue("@Email", CustomerItem.Email)
                        Else
                            .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Email=@Email"

                        If CustomerItem.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", CustomerItem.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Contact=@Contact"

                        ' AltContact is independent of Contact. An empty Contact with AltContact
                        ' set stores NULL beside the alternate name, and neither is copied into
                        ' the other.
                        If CustomerItem.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", CustomerItem.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",AltContact=@AltContact"

                        ' CustomerTypeRef, TermsRef and SalesRepRef follow the same two-column
                        ' rule as ClassRef, with each half cleared on its own when empty.
                        If CustomerItem.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", CustomerItem.CustomerTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomerTypeRef_ListID=@CustomerTypeRef_ListID"

                        If CustomerItem.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", CustomerItem.CustomerTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomerTypeRef_FullName=@CustomerTypeRef_FullName"

                        If CustomerItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", CustomerItem.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",TermsRef_ListID=@TermsRef_ListID"

                        If CustomerItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", CustomerItem.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",TermsRef_FullName=@TermsRef_FullName"

                        If CustomerItem.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", CustomerItem.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        If CustomerItem.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", CustomerItem.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",SalesRepRef_FullName=@SalesRepRef_FullName"

                        If CustomerItem.Balance <> "" Then
                            ' Convert.ToDecimal reads with the invariant culture, so "1234.50" is
                            ' read as 1234.50 whatever the current culture is. Text it cannot read
                            ' throws and fails the record.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(CustomerItem.Balance, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@Balance", Convert.DBNull)
                        End If
                        ' Balance is always in the statement. With source text 1,234.50, the
                        ' invariant culture reads the comma as a thousands mark and sends 1234.50.
                        ' An empty Balance sends NULL, not zero, so the column ends empty rather
                        ' than at 0.
                        insertMySQL = insertMySQL + ",Balance=@Balance"

                        If CustomerItem.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is read with the current culture, unlike the amounts
                            ' around it, so the same text can convert to different dates on
                            ' machines with different regional settings. Unlike the job dates
                            ' further down, it is cleared to NULL when empty.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(CustomerItem.OpenBalanceDate))
                        Else
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",OpenBalanceDate=@OpenBalanceDate"

                        If CustomerItem.TotalBalance <> "" Then
                            ' TotalBalance converts the same way as Balance. The two are separate
                            ' values from the source, and neither is computed from the other here.
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(CustomerItem.TotalBalance, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@TotalBalance", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",TotalBalance=@TotalBalance"

                        If CustomerItem.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", CustomerItem.SalesTaxCodeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"

                        If CustomerItem.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", CustomerItem.SalesTaxCodeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"

                        ' ItemSalesTaxRef and SalesTaxCodeRef are two independent pairs of
                        ' columns, each cleared half by half when empty.
                        If CustomerItem.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", CustomerItem.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If CustomerItem.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", CustomerItem.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        ' SalesTaxCountry is stored as the text given. Nothing here checks it
                        ' against BillAddress_Country or ShipAddress_Country.
                        If CustomerItem.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", CustomerItem.SalesTaxCountry)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCountry", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",SalesTaxCountry=@SalesTaxCountry"

                        If CustomerItem.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", CustomerItem.ResaleNumber)
                        Else
                            .Parameters.AddWithValue("@ResaleNumber", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",ResaleNumber=@ResaleNumber"

                        ' AccountNumber and ResaleNumber are sent as text, so leading zeros and
                        ' letters pass through unchanged. An empty value clears the column.
                        If CustomerItem.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", CustomerItem.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",AccountNumber=@AccountNumber"

                        If CustomerItem.CreditLimit <> "" Then
                            ' CreditLimit uses the invariant culture too. Text such as 12,50 is
                            ' read with the comma as a thousands mark and is sent as 1250, not
                            ' 12.50, so the source must use a point as the decimal mark.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(CustomerItem.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@CreditLimit", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CreditLimit=@CreditLimit"

                        If CustomerItem.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", CustomerItem.PFDPaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",PFDPaymentMethodRef_ListID=@PFDPaymentMethodRef_ListID"

                        ' The PFDPaymentMethodRef pair is handled like the other references, with
                        ' each half bound or cleared separately.
                        If CustomerItem.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", CustomerItem.PFDPaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",PFDPaymentMethodRef_FullName=@PFDPaymentMethodRef_FullName"

                        If CustomerItem.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", CustomerItem.CreditCardNumber)
                        Else
                            .Parameters.AddWithValue("@CreditCardNumber", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CreditCardNumber=@CreditCardNumber"

                        ' The expiry month and year, NameOnCard, CreditCardAddress and
                        ' CreditCardPostalCode are updated only when present, so an empty value
                        ' keeps the stored one. CreditCardNumber above is set to NULL when empty.
                        If CustomerItem.ExpirationMonth <> "" Then
                            ' Int32.Parse checks only that the text is a whole number, not that it
                            ' is a valid month, so 13 is sent as 13 and 0 as 0. Spaces around the
                            ' number are accepted, so " 7 " becomes 7.
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(CustomerItem.ExpirationMonth))
                            insertMySQL = insertMySQL + ",ExpirationMonth=@ExpirationMonth"
                        End If

                        If CustomerItem.ExpirationYear <> "" Then
                            ' The year is sent as whatever number the text holds. A value of 24 is
                            ' sent as 24, and nothing here widens it.
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(CustomerItem.ExpirationYear))
                            insertMySQL = insertMySQL + ",ExpirationYear=@ExpirationYear"
                        End If

                        If CustomerItem.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", CustomerItem.NameOnCard)
                            insertMySQL = insertMySQL + ",NameOnCard=@NameOnCard"
                        End If

                        If CustomerItem.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", CustomerItem.CreditCardAddress)
                            insertMySQL = insertMySQL + ",CreditCardAddress=@CreditCardAddress"
                        End If

                        If CustomerItem.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", CustomerItem.CreditCardPostalCode)
                            insertMySQL = insertMySQL + ",CreditCardPostalCode=@CreditCardPostalCode"
                        End If

                        ' JobStatus is plain text, sent without parsing or any check against a
                        ' list of allowed values. It is cleared when empty.
                        If CustomerItem.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", CustomerItem.JobStatus)
                        Else
                            .Parameters.AddWithValue("@JobStatus", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",JobStatus=@JobStatus"

                        ' The three job dates and JobDesc are updated only when present. JobStatus
                        ' above is cleared to NULL when empty.
                        If CustomerItem.JobStartDate <> "" Then
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(CustomerItem.JobStartDate))
                            insertMySQL = insertMySQL + ",JobStartDate=@JobStartDate"
                        End If

                        If CustomerItem.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(CustomerItem.JobProjectedEndDate))
                            insertMySQL = insertMySQL + ",JobProjectedEndDate=@JobProjectedEndDate"
                        End If

                        ' The start, projected end and end dates are each converted on their own,
                        ' with no check of their order. An end date earlier than the start date is
                        ' written as given.
                        If CustomerItem.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(CustomerItem.JobEndDate))
                            insertMySQL = insertMySQL + ",JobEndDate=@JobEndDate"
                        End If

                        If CustomerItem.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", CustomerItem.JobDesc)
                            insertMySQL = insertMySQL + ",JobDesc=@JobDesc"
                        End If

                        ' JobTypeRef follows the two-column clear-on-empty rule, even though
                        ' JobDesc just above keeps its stored value when empty.
                        If CustomerItem.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", CustomerItem.JobTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@JobTypeRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",JobTypeRef_ListID=@JobTypeRef_ListID"

                        If CustomerItem.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", CustomerItem.JobTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@JobTypeRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",JobTypeRef_FullName=@JobTypeRef_FullName"

                        ' Notes on the customer row is cleared when empty. It is a single column
                        ' on this row, separate from the additionalnotesret rows written in the
                        ' last child pass.
                        If CustomerItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", CustomerItem.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Notes=@Notes"

                        If CustomerItem.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", CustomerItem.PriceLevelRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",PriceLevelRef_ListID=@PriceLevelRef_ListID"

                        If CustomerItem.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", CustomerItem.PriceLevelRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",PriceLevelRef_FullName=@PriceLevelRef_FullName"

                        ' ExternalGUID is updated only when present, unlike the surrounding
                        ' fields, which are cleared to NULL when empty.
                        If CustomerItem.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", CustomerItem.ExternalGUID)
                            insertMySQL = insertMySQL + ",ExternalGUID=@ExternalGUID"
                        End If

                        ' TaxRegistrationNumber, the CurrencyRef pair, DeliveryMethod, JobTitle,
                        ' Cc and PreferredDeliveryMethod all follow the clear-on-empty rule, each
                        ' bound as text.
                        If CustomerItem.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", CustomerItem.TaxRegistrationNumber)
                        Else
                            .Parameters.AddWithValue("@TaxRegistrationNumber", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",TaxRegistrationNumber=@TaxRegistrationNumber"

                        If CustomerItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", CustomerItem.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If CustomerItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", CustomerItem.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        ' DeliveryMethod and PreferredDeliveryMethod are separate properties
                        ' written to separate columns. Nothing here copies one into the other.
                        If CustomerItem.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", CustomerItem.DeliveryMethod)
                        Else
                            .Parameters.AddWithValue("@DeliveryMethod", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",DeliveryMethod=@DeliveryMethod"

                        If CustomerItem.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", CustomerItem.JobTitle)
                        Else
                            .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",JobTitle=@JobTitle"

                        ' Cc is stored as the text given, with no check that it has the form of an
                        ' email address.
                        If CustomerItem.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", CustomerItem.Cc)
                        Else
                            .Parameters.AddWithValue("@Cc", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",Cc=@Cc"

                        If CustomerItem.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", CustomerItem.PreferredDeliveryMethod)
                        Else
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",PreferredDeliveryMethod=@PreferredDeliveryMethod"

                        'add custom fields and userdata to query

                        If CustomerItem.CustomField1 <> "" Then
                            ' An update can only replace or clear a custom field. No branch keeps
                            ' its stored value, unlike UserData below. A customer whose source has
                            ' CustomField3 empty ends with NULL in CustomField3, whatever the row
                            ' held before.
                            .Parameters.AddWithValue("@CustomField1", CustomerItem.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' All fifteen custom fields are always in the UPDATE and are sent as NULL
                        ' when empty. The customer table must have CustomField1 through
                        ' CustomField15, or every update fails.
                        insertMySQL = insertMySQL + ",CustomField1=@CustomField1"

                        If CustomerItem.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", CustomerItem.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField2=@CustomField2"

                        If CustomerItem.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", CustomerItem.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField3=@CustomField3"

                        If CustomerItem.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", CustomerItem.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField4=@CustomField4"

                        If CustomerItem.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", CustomerItem.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField5=@CustomField5"

                        If CustomerItem.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", CustomerItem.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField6=@CustomField6"

                        If CustomerItem.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", CustomerItem.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField7=@CustomField7"

                        If CustomerItem.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", CustomerItem.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField8=@CustomField8"

                        If CustomerItem.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", CustomerItem.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField9=@CustomField9"

                        If CustomerItem.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", CustomerItem.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField10=@CustomField10"

                        If CustomerItem.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", CustomerItem.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField11=@CustomField11"

                        If CustomerItem.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", CustomerItem.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField12=@CustomField12"

                        If CustomerItem.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", CustomerItem.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField13=@CustomField13"

                        If CustomerItem.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", CustomerItem.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        insertMySQL = insertMySQL + ",CustomField14=@CustomField14"

                        If CustomerItem.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", CustomerItem.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        ' CustomField15 is the last item written on every update. Only UserData
                        ' and LSData can follow it, and both are optional.
                        insertMySQL = insertMySQL + ",CustomField15=@CustomField15"

                        ' UserData is written only when present, so an empty value never clears
                        ' the stored one. gSupportUserDataField also forces the existence check
                        ' earlier in the loop.
                        If CustomerItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", CustomerItem.UserData)
                            insertMySQL = insertMySQL + ",UserData=@UserData"
                        End If

                        'if record was added or modified via the SDK then update the LSData field to equal "QBAdded" or "QBUpdated"
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' LSData is chosen by comparing the parsed timestamps. Equal times
                            ' give QBAdded, a TimeCreated earlier than TimeModified gives
                            ' QBUpdated, and a later TimeCreated leaves LSData out of the
                            ' statement. For example, 10:00:00 and 10:00:00 gives QBAdded, while
                            ' 10:00:00 and 10:05:00 gives QBUpdated. The texts are compared as
                            ' DateTime values, so two formats of the same moment count as equal.
                            ' Both are parsed even when empty, so with this setting on, a record
                            ' missing either timestamp throws and is logged instead of written.
                            If DateTime.Parse(CustomerItem.TimeCreated) = DateTime.Parse(CustomerItem.TimeModified) Then
                                ' When neither branch is taken, LSData is not in the SET list, so
                                ' the row keeps whatever LSData it held before this update. Each
                                ' branch adds @LSData at most once, so the parameter and its
                                ' placeholder always come together.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                insertMySQL = insertMySQL + ",LSData=@LSData"
                            ElseIf DateTime.Parse(CustomerItem.TimeCreated) < DateTime.Parse(CustomerItem.TimeModified) Then
                                ' QBUpdated is written whenever the source shows a modification
                                ' later than creation. Updating the same record on a later run
                                ' writes QBUpdated again, even if LSData held another value in
                                ' between.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                insertMySQL = insertMySQL + ",LSData=@LSData"
                            End If
                        End If

                        ' This exact prefix match, including the capital S in Set and the space
                        ' after it, is what removes the leading comma when TimeCreated was empty.
                        ' Changing the casing or spacing of the prefix, either here or where the
                        ' statement is started, would leave the comma in place, and the statement
                        ' would not parse.
                        insertMySQL = insertMySQL.Replace("UPDATE customer Set ,", "UPDATE customer Set ")
                        ' ListID is the only thing that narrows this UPDATE to one customer. The
                        ' WHERE clause is added only when ListID has text, so a record on this
                        ' path must carry one. When several stored rows share the ListID, all of
                        ' them receive the same values.
                        If CustomerItem.ListID <> "" Then
                            'update - use listid as key
                            .Parameters.AddWithValue("@ListID", CustomerItem.ListID)
                            ' The WHERE clause is appended after the Replace, so the Replace only
                            ' ever sees the SET list and cannot touch this clause.
                            insertMySQL = insertMySQL + " WHERE ListID=@ListID"

                        End If

                        ' Nothing here opens the connection, so oConnMySQL must already be open
                        ' when ExecuteNonQuery runs.
                        .Connection = oConnMySQL
                        ' Text makes the server run CommandText as an SQL statement, with each
                        ' @name bound from the Parameters collection filled above.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only now because each append makes insertMySQL a
                        ' new, longer string. A value assigned earlier would keep the shorter
                        ' text.
                        .CommandText = insertMySQL

                    End With

                    'execute the query
                    commandMySQL.ExecuteNonQuery()

                    'record was updated
                    gRowsUpdated += 1

                Else

                    'record was NOT found in db - so add it

                    insertFieldsMySQL = ""
                    ' Both lists are cleared before every INSERT, because the same variables are
                    ' shared across customers and, later, across every child row in every pass.
                    insertValuesMySQL = ""

                    'built query to insert record into db

                    insertMySQL = "INSERT INTO customer ( "

                    ' A new command for each record starts with an empty parameter list. Reusing
                    ' the previous command would add each @name a second time.
                    commandMySQL = New MySqlCommand

                    With commandMySQL

                        ' ListID opens the column and value lists without a comma, and every later
                        ' field starts with one. The INSERT is valid only when ListID has text.
                        If CustomerItem.ListID <> "" Then
                            ' Unlike the update path, no Replace runs here, so the leading item
                            ' must be ListID. A finished statement reads, for example, INSERT INTO
                            ' customer ( ListID,TimeCreated,Name,...,CustomField15 ) VALUES (
                            ' @ListID,@TimeCreated,@Name,...,@CustomField15 ), with the two lists
                            ' always the same length.
                            .Parameters.AddWithValue("@ListID", CustomerItem.ListID)
                            insertFieldsMySQL += "ListID"
                            insertValuesMySQL += "@ListID"
                        End If

                        If CustomerItem.TimeCreated <> "" Then
                            ' TimeCreated is read with the current culture, as in the update path.
                            ' It is left out when empty, so the column gets its default.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(CustomerItem.TimeCreated))
                            insertFieldsMySQL += ",TimeCreated"
                            insertValuesMySQL += ",@TimeCreated"
                        End If

                        If CustomerItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(CustomerItem.TimeModified))
                            insertFieldsMySQL += ",TimeModified"
                            insertValuesMySQL += ",@TimeModified"
                        End If

                        If CustomerItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", CustomerItem.EditSequence)
                            insertFieldsMySQL += ",EditSequence"
                            insertValuesMySQL += ",@EditSequence"
                        End If

                        If CustomerItem.Name <> "" Then
                            .Parameters.AddWithValue("@Name", CustomerItem.Name)
                            insertFieldsMySQL += ",Name"
                            insertValuesMySQL += ",@Name"
                        End If

                        If CustomerItem.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", CustomerItem.FullName)
                            insertFieldsMySQL += ",FullName"
                            insertValuesMySQL += ",@FullName"
                        End If

                        If CustomerItem.IsActive <> "" Then
                            ' IsActive is inserted only when present, so a new row without it gets
                            ' whatever default the column defines. When present it is bound as a
                            ' Boolean.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(CustomerItem.IsActive))
                            insertFieldsMySQL += ",IsActive"
                            insertValuesMySQL += ",@IsActive"
                        End If

                        ' Columns that the update path clears to NULL are simply left out here
                        ' when empty, so a new row gets the column default instead. Only the
                        ' custom fields are always listed.
                        If CustomerItem.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", CustomerItem.ClassRef_ListID)
                            insertFieldsMySQL += ",ClassRef_ListID"
                            insertValuesMySQL += ",@ClassRef_ListID"
                        End If

                        If CustomerItem.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", CustomerItem.ClassRef_FullName)
                            insertFieldsMySQL += ",ClassRef_FullName"
                            insertValuesMySQL += ",@ClassRef_FullName"
                        End If

                        If CustomerItem.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", CustomerItem.ParentRef_ListID)
                            insertFieldsMySQL += ",ParentRef_ListID"
                            insertValuesMySQL += ",@ParentRef_ListID"
                        End If

                        If CustomerItem.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", CustomerItem.ParentRef_FullName)
                            insertFieldsMySQL += ",ParentRef_FullName"
                            insertValuesMySQL += ",@ParentRef_FullName"
                        End If

                        If CustomerItem.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(CustomerItem.Sublevel))
                            insertFieldsMySQL += ",Sublevel"
                            insertValuesMySQL += ",@Sublevel"
                        End If

                        If CustomerItem.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", CustomerItem.CompanyName)
                            insertFieldsMySQL += ",CompanyName"
                            insertValuesMySQL += ",@CompanyName"
                        End If

                        If CustomerItem.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", CustomerItem.Salutation)
                            insertFieldsMySQL += ",Salutation"
                            insertValuesMySQL += ",@Salutation"
                        End If

                        If CustomerItem.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", CustomerItem.FirstName)
                            insertFieldsMySQL += ",FirstName"
                            insertValuesMySQL += ",@FirstName"
                        End If

                        If CustomerItem.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", CustomerItem.MiddleName)
                            insertFieldsMySQL += ",MiddleName"
                            insertValuesMySQL += ",@MiddleName"
                        End If

                        If CustomerItem.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", CustomerItem.LastName)
                            insertFieldsMySQL += ",LastName"
                            insertValuesMySQL += ",@LastName"
                        End If

                        If CustomerItem.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", CustomerItem.Suffix)
                            insertFieldsMySQL += ",Suffix"
                            insertValuesMySQL += ",@Suffix"
                        End If

                        If CustomerItem.PrintAs <> "" Then
                            ' PrintAs, like every other name field, is omitted on insert when
                            ' empty, so the new row carries no explicit NULL for it.
                            .Parameters.AddWithValue("@PrintAs", CustomerItem.PrintAs)
                            insertFieldsMySQL += ",PrintAs"
                            insertValuesMySQL += ",@PrintAs"
                        End If

                        If CustomerItem.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", CustomerItem.BillAddress_Addr1)
                            insertFieldsMySQL += ",BillAddress_Addr1"
                            insertValuesMySQL += ",@BillAddress_Addr1"
                        End If

                        If CustomerItem.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", CustomerItem.BillAddress_Addr2)
                            insertFieldsMySQL += ",BillAddress_Addr2"
                            insertValuesMySQL += ",@BillAddress_Addr2"
                        End If

                        If CustomerItem.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", CustomerItem.BillAddress_Addr3)
                            insertFieldsMySQL += ",BillAddress_Addr3"
                            insertValuesMySQL += ",@BillAddress_Addr3"
                        End If

                        If CustomerItem.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", CustomerItem.BillAddress_Addr4)
                            insertFieldsMySQL += ",BillAddress_Addr4"
                            insertValuesMySQL += ",@BillAddress_Addr4"
                        End If

                        If CustomerItem.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", CustomerItem.BillAddress_Addr5)
                            insertFieldsMySQL += ",BillAddress_Addr5"
                            insertValuesMySQL += ",@BillAddress_Addr5"
                        End If

                        If CustomerItem.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", CustomerItem.BillAddress_City)
                            insertFieldsMySQL += ",BillAddress_City"
                            insertValuesMySQL += ",@BillAddress_City"
                        End If

                        If CustomerItem.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", CustomerItem.BillAddress_State)
                            insertFieldsMySQL += ",BillAddress_State"
                            insertValuesMySQL += ",@BillAddress_State"
                        End If

                        If CustomerItem.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", CustomerItem.BillAddress_PostalCode)
                            insertFieldsMySQL += ",BillAddress_PostalCode"
                            insertValuesMySQL += ",@BillAddress_PostalCode"
                        End If

                        If CustomerItem.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", CustomerItem.BillAddress_Country)
                            insertFieldsMySQL += ",BillAddress_Country"
                            insertValuesMySQL += ",@BillAddress_Country"
                        End If

                        If CustomerItem.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", CustomerItem.BillAddress_Note)
                            insertFieldsMySQL += ",BillAddress_Note"
                            insertValuesMySQL += ",@BillAddress_Note"
                        End If

                        If CustomerItem.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", CustomerItem.ShipAddress_Addr1)
                            insertFieldsMySQL += ",ShipAddress_Addr1"
                            insertValuesMySQL += ",@ShipAddress_Addr1"
                        End If

                        If CustomerItem.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", CustomerItem.ShipAddress_Addr2)
                            insertFieldsMySQL += ",ShipAddress_Addr2"
                            insertValuesMySQL += ",@ShipAddress_Addr2"
                        End If

                        If CustomerItem.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", CustomerItem.ShipAddress_Addr3)
                            insertFieldsMySQL += ",ShipAddress_Addr3"
                            insertValuesMySQL += ",@ShipAddress_Addr3"
                        End If

                        If CustomerItem.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", CustomerItem.ShipAddress_Addr4)
                            insertFieldsMySQL += ",ShipAddress_Addr4"
                            insertValuesMySQL += ",@ShipAddress_Addr4"
                        End If

                        If CustomerItem.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", CustomerItem.ShipAddress_Addr5)
                            insertFieldsMySQL += ",ShipAddress_Addr5"
                            insertValuesMySQL += ",@ShipAddress_Addr5"
                        End If

                        If CustomerItem.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", CustomerItem.ShipAddress_City)
                            insertFieldsMySQL += ",ShipAddress_City"
                            insertValuesMySQL += ",@ShipAddress_City"
                        End If

                        If CustomerItem.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", CustomerItem.ShipAddress_State)
                            insertFieldsMySQL += ",ShipAddress_State"
                            insertValuesMySQL += ",@ShipAddress_State"
                        End If

                        If CustomerItem.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", CustomerItem.ShipAddress_PostalCode)
                            insertFieldsMySQL += ",ShipAddress_PostalCode"
                            insertValuesMySQL += ",@ShipAddress_PostalCode"
                        End If

                        If CustomerItem.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", CustomerItem.ShipAddress_Country)
                            insertFieldsMySQL += ",ShipAddress_Country"
                            insertValuesMySQL += ",@ShipAddress_Country"
                        End If

                        If CustomerItem.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", CustomerItem.ShipAddress_Note)
                            insertFieldsMySQL += ",ShipAddress_Note"
                            insertValuesMySQL += ",@ShipAddress_Note"
                        End If

                        If CustomerItem.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", CustomerItem.Phone)
                            insertFieldsMySQL += ",Phone"
                            insertValuesMySQL += ",@Phone"
                        End If

                        If CustomerItem.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", CustomerItem.Mobile)
                            insertFieldsMySQL += ",Mobile"
                            insertValuesMySQL += ",@Mobile"
                        End If

                        If CustomerItem.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", CustomerItem.Pager)
                            insertFieldsMySQL += ",Pager"
                            insertValuesMySQL += ",@Pager"
                        End If

                        ' For a string, this test matches the <> "" used everywhere else. Any
                        ' non-empty text sorts after "", and VB compares Nothing as "".
                        If CustomerItem.AltPhone > "" Then
                            .Parameters.AddWithValue("@AltPhone", CustomerItem.AltPhone)
                            insertFieldsMySQL += ",AltPhone"
                            insertValuesMySQL += ",@AltPhone"
                        End If

                        If CustomerItem.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", CustomerItem.Fax)
                            insertFieldsMySQL += ",Fax"
                            insertValuesMySQL += ",@Fax"
                        End If

                        If CustomerItem.Email <> "" Then
                            .Parameters.AddWithValue("@Email", CustomerItem.Email)
                            insertFieldsMySQL += ",Email"
                            insertValuesMySQL += ",@Email"
                        End If

                        If CustomerItem.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", CustomerItem.Contact)
                            insertFieldsMySQL += ",Contact"
                            insertValuesMySQL += ",@Contact"
                        End If

                        If CustomerItem.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", CustomerItem.AltContact)
                            insertFieldsMySQL += ",AltContact"
                            insertValuesMySQL += ",@AltContact"
                        End If

                        If CustomerItem.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", CustomerItem.CustomerTypeRef_ListID)
                            insertFieldsMySQL += ",CustomerTypeRef_ListID"
                            insertValuesMySQL += ",@CustomerTypeRef_ListID"
                        End If

                        If CustomerItem.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", CustomerItem.CustomerTypeRef_FullName)
                            insertFieldsMySQL += ",CustomerTypeRef_FullName"
                            insertValuesMySQL += ",@CustomerTypeRef_FullName"
                        End If

                        If CustomerItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", CustomerItem.TermsRef_ListID)
                            insertFieldsMySQL += ",TermsRef_ListID"
                            insertValuesMySQL += ",@TermsRef_ListID"
                        End If

                        If CustomerItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", CustomerItem.TermsRef_FullName)
                            insertFieldsMySQL += ",TermsRef_FullName"
                            insertValuesMySQL += ",@TermsRef_FullName"
                        End If

                        If CustomerItem.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", CustomerItem.SalesRepRef_ListID)
                            insertFieldsMySQL += ",SalesRepRef_ListID"
                            insertValuesMySQL += ",@SalesRepRef_ListID"
                        End If

                        If CustomerItem.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", CustomerItem.SalesRepRef_FullName)
                            insertFieldsMySQL += ",SalesRepRef_FullName"
                            insertValuesMySQL += ",@SalesRepRef_FullName"
                        End If

                        If CustomerItem.Balance <> "" Then
                            ' The test is on the text, not on the number, so a balance of 0.00 is
                            ' still written, as 0, rather than left to the column default.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(CustomerItem.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            insertFieldsMySQL += ",Balance"
                            insertValuesMySQL += ",@Balance"
                        End If

                        If CustomerItem.OpenBalanceDate <> "" Then
                            ' The date is read with the current culture, as in the update path.
                            ' When it is empty it is left out, and the column takes its default.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(CustomerItem.OpenBalanceDate))
                            insertFieldsMySQL += ",OpenBalanceDate"
                            insertValuesMySQL += ",@OpenBalanceDate"
                        End If

                        If CustomerItem.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(CustomerItem.TotalBalance, System.Globalization.CultureInfo.InvariantCulture))
                            insertFieldsMySQL += ",TotalBalance"
                            insertValuesMySQL += ",@TotalBalance"
                        End If

                        If CustomerItem.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", CustomerItem.SalesTaxCodeRef_ListID)
                            insertFieldsMySQL += ",SalesTaxCodeRef_ListID"
                            insertValuesMySQL += ",@SalesTaxCodeRef_ListID"
                        End If

                        If CustomerItem.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", CustomerItem.SalesTaxCodeRef_FullName)
                            insertFieldsMySQL += ",SalesTaxCodeRef_FullName"
                            insertValuesMySQL += ",@SalesTaxCodeRef_FullName"
                        End If

                        If CustomerItem.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", CustomerItem.ItemSalesTaxRef_ListID)
                            insertFieldsMySQL += ",ItemSalesTaxRef_ListID"
                            insertValuesMySQL += ",@ItemSalesTaxRef_ListID"
                        End If

                        If CustomerItem.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", CustomerItem.ItemSalesTaxRef_FullName)
                            insertFieldsMySQL += ",ItemSalesTaxRef_FullName"
                            insertValuesMySQL += ",@ItemSalesTaxRef_FullName"
                        End If

                        If CustomerItem.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", CustomerItem.SalesTaxCountry)
                            insertFieldsMySQL += ",SalesTaxCountry"
                            insertValuesMySQL += ",@SalesTaxCountry"
                        End If

                        If CustomerItem.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", CustomerItem.ResaleNumber)
                            insertFieldsMySQL += ",ResaleNumber"
                            insertValuesMySQL += ",@ResaleNumber"
                        End If

                        If CustomerItem.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", CustomerItem.AccountNumber)
                            insertFieldsMySQL += ",AccountNumber"
                            insertValuesMySQL += ",@AccountNumber"
                        End If

                        If CustomerItem.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(CustomerItem.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            insertFieldsMySQL += ",CreditLimit"
                            insertValuesMySQL += ",@CreditLimit"
                        End If

                        If CustomerItem.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", CustomerItem.PFDPaymentMethodRef_ListID)
                            insertFieldsMySQL += ",PFDPaymentMethodRef_ListID"
                            insertValuesMySQL += ",@PFDPaymentMethodRef_ListID"
                        End If

                        If CustomerItem.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", CustomerItem.PFDPaymentMethodRef_FullName)
                            insertFieldsMySQL += ",PFDPaymentMethodRef_FullName"
                            insertValuesMySQL += ",@PFDPaymentMethodRef_FullName"
                        End If

                        If CustomerItem.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", CustomerItem.CreditCardNumber)
                            insertFieldsMySQL += ",CreditCardNumber"
                            insertValuesMySQL += ",@CreditCardNumber"
                        End If

                        If CustomerItem.ExpirationMonth <> "" Then
                            ' The month and year go through Int32.Parse here as on the update
                            ' path, so text such as 7.0 throws and the customer is not inserted.
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(CustomerItem.ExpirationMonth))
                            insertFieldsMySQL += ",ExpirationMonth"
                            insertValuesMySQL += ",@ExpirationMonth"
                        End If

                        If CustomerItem.ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(CustomerItem.ExpirationYear))
                            insertFieldsMySQL += ",ExpirationYear"
                            insertValuesMySQL += ",@ExpirationYear"
                        End If

                        If CustomerItem.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", CustomerItem.NameOnCard)
                            insertFieldsMySQL += ",NameOnCard"
                            insertValuesMySQL += ",@NameOnCard"
                        End If

                        If CustomerItem.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", CustomerItem.CreditCardAddress)
                            insertFieldsMySQL += ",CreditCardAddress"
                            insertValuesMySQL += ",@CreditCardAddress"
                        End If

                        If CustomerItem.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", CustomerItem.CreditCardPostalCode)
                            insertFieldsMySQL += ",CreditCardPostalCode"
                            insertValuesMySQL += ",@CreditCardPostalCode"
                        End If

                        If CustomerItem.JobStatus <> "" Then
                            ' JobStatus is inserted only when present. Here, unlike the update, an
                            ' empty value leaves the column to its default instead of naming it.
                            .Parameters.AddWithValue("@JobStatus", CustomerItem.JobStatus)
                            insertFieldsMySQL += ",JobStatus"
                            insertValuesMySQL += ",@JobStatus"
                        End If

                        If CustomerItem.JobStartDate <> "" Then
                            ' Job dates convert with the current culture, as in the update path. A
                            ' new row without them gets the column defaults rather than an
                            ' explicit NULL.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(CustomerItem.JobStartDate))
                            insertFieldsMySQL += ",JobStartDate"
                            insertValuesMySQL += ",@JobStartDate"
                        End If

                        If CustomerItem.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(CustomerItem.JobProjectedEndDate))
                            insertFieldsMySQL += ",JobProjectedEndDate"
                            insertValuesMySQL += ",@JobProjectedEndDate"
                        End If

                        If CustomerItem.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(CustomerItem.JobEndDate))
                            insertFieldsMySQL += ",JobEndDate"
                            insertValuesMySQL += ",@JobEndDate"
                        End If

                        If CustomerItem.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", CustomerItem.JobDesc)
                            insertFieldsMySQL += ",JobDesc"
                            insertValuesMySQL += ",@JobDesc"
                        End If

                        If CustomerItem.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", CustomerItem.JobTypeRef_ListID)
                            insertFieldsMySQL += ",JobTypeRef_ListID"
                            insertValuesMySQL += ",@JobTypeRef_ListID"
                        End If

                        If CustomerItem.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", CustomerItem.JobTypeRef_FullName)
                            insertFieldsMySQL += ",JobTypeRef_FullName"
                            insertValuesMySQL += ",@JobTypeRef_FullName"
                        End If

                        If CustomerItem.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", CustomerItem.Notes)
                            insertFieldsMySQL += ",Notes"
                            insertValuesMySQL += ",@Notes"
                        End If

                        If CustomerItem.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", CustomerItem.PriceLevelRef_ListID)
                            insertFieldsMySQL += ",PriceLevelRef_ListID"
                            insertValuesMySQL += ",@PriceLevelRef_ListID"
                        End If

                        If CustomerItem.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", CustomerItem.PriceLevelRef_FullName)
                            insertFieldsMySQL += ",PriceLevelRef_FullName"
                            insertValuesMySQL += ",@PriceLevelRef_FullName"
                        End If

                        If CustomerItem.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as the text given, with no check that it
                            ' has GUID form.
                            .Parameters.AddWithValue("@ExternalGUID", CustomerItem.ExternalGUID)
                            insertFieldsMySQL += ",ExternalGUID"
                            insertValuesMySQL += ",@ExternalGUID"
                        End If

                        If CustomerItem.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", CustomerItem.TaxRegistrationNumber)
                            insertFieldsMySQL += ",TaxRegistrationNumber"
                            insertValuesMySQL += ",@TaxRegistrationNumber"
                        End If

                        If CustomerItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", CustomerItem.CurrencyRef_ListID)
                            insertFieldsMySQL += ",CurrencyRef_ListID"
                            insertValuesMySQL += ",@CurrencyRef_ListID"
                        End If

                        If CustomerItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", CustomerItem.CurrencyRef_FullName)
                            insertFieldsMySQL += ",CurrencyRef_FullName"
                            insertValuesMySQL += ",@CurrencyRef_FullName"
                        End If

                        If CustomerItem.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", CustomerItem.DeliveryMethod)
                            insertFieldsMySQL += ",DeliveryMethod"
                            insertValuesMySQL += ",@DeliveryMethod"
                        End If

                        If CustomerItem.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", CustomerItem.JobTitle)
                            insertFieldsMySQL += ",JobTitle"
                            insertValuesMySQL += ",@JobTitle"
                        End If

                        If CustomerItem.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", CustomerItem.Cc)
                            insertFieldsMySQL += ",Cc"
                            insertValuesMySQL += ",@Cc"
                        End If

                        If CustomerItem.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", CustomerItem.PreferredDeliveryMethod)
                            insertFieldsMySQL += ",PreferredDeliveryMethod"
                            insertValuesMySQL += ",@PreferredDeliveryMethod"
                        End If

                        'add custom fields and userdata to query

                        If CustomerItem.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", CustomerItem.CustomField1)
                        Else
                            ' An empty custom field is sent as an explicit NULL rather than left
                            ' out of the lists. That sets it apart from the optional columns
                            ' above, where leaving the column out is what lets the column default
                            ' apply.
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' All fifteen custom fields are always in the INSERT, NULL when empty.
                        ' This is the one place the insert path names columns whose source is
                        ' empty.
                        insertFieldsMySQL += ",CustomField1"
                        insertValuesMySQL += ",@CustomField1"

                        If CustomerItem.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", CustomerItem.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField2"
                        insertValuesMySQL += ",@CustomField2"

                        If CustomerItem.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", CustomerItem.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField3"
                        insertValuesMySQL += ",@CustomField3"

                        If CustomerItem.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", CustomerItem.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField4"
                        insertValuesMySQL += ",@CustomField4"

                        If CustomerItem.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", CustomerItem.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField5"
                        insertValuesMySQL += ",@CustomField5"

                        If CustomerItem.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", CustomerItem.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField6"
                        insertValuesMySQL += ",@CustomField6"

                        If CustomerItem.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", CustomerItem.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField7"
                        insertValuesMySQL += ",@CustomField7"

                        If CustomerItem.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", CustomerItem.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField8"
                        insertValuesMySQL += ",@CustomField8"

                        If CustomerItem.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", CustomerItem.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField9"
                        insertValuesMySQL += ",@CustomField9"

                        If CustomerItem.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", CustomerItem.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField10"
                        insertValuesMySQL += ",@CustomField10"

                        If CustomerItem.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", CustomerItem.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField11"
                        insertValuesMySQL += ",@CustomField11"

                        If CustomerItem.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", CustomerItem.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField12"
                        insertValuesMySQL += ",@CustomField12"

                        If CustomerItem.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", CustomerItem.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField13"
                        insertValuesMySQL += ",@CustomField13"

                        If CustomerItem.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", CustomerItem.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        insertFieldsMySQL += ",CustomField14"
                        insertValuesMySQL += ",@CustomField14"

                        If CustomerItem.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", CustomerItem.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If

                        ' The value list is closed with these, so nothing may be appended after
                        ' the custom fields except UserData and LSData.
                        insertFieldsMySQL += ",CustomField15"
                        insertValuesMySQL += ",@CustomField15"

                        ' UserData follows the custom fields. When present it is the last or
                        ' second-to-last item in both lists, depending on whether LSData is added
                        ' after it.
                        If CustomerItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", CustomerItem.UserData)
                            insertFieldsMySQL += ",UserData"
                            insertValuesMySQL += ",@UserData"
                        End If

                        'if record was added or modified via the SDK then update the LSData field to equal "QBAdded" or "QBUpdated"
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' This uses the same timestamp rule as the update path. When neither
                            ' comparison holds, LSData is not in the column list and the new row
                            ' gets the column default. An empty or unreadable timestamp throws
                            ' here and the customer is not inserted.
                            If DateTime.Parse(CustomerItem.TimeCreated) = DateTime.Parse(CustomerItem.TimeModified) Then
                                ' LSData is added at most once per insert and is always the final
                                ' item when present. When both timestamps are equal, a new row
                                ' gets QBAdded.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                insertFieldsMySQL += ",LSData"
                                insertValuesMySQL += ",@LSData"
                            ElseIf DateTime.Parse(CustomerItem.TimeCreated) < DateTime.Parse(CustomerItem.TimeModified) Then
                                ' A new row can also get QBUpdated, when its source was modified
                                ' after it was created. The choice rests only on the two
                                ' timestamps, not on whether the row is being inserted.
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                insertFieldsMySQL += ",LSData"
                                insertValuesMySQL += ",@LSData"
                            End If
                        End If

                        'finish the query
                        insertMySQL = insertMySQL + insertFieldsMySQL & " ) VALUES ( " & insertValuesMySQL & " )"

                        ' The text is assigned only after both lists are closed, and the column
                        ' and value lists must stay the same length and order.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = insertMySQL

                    End With

                    'execute insert
                    commandMySQL.ExecuteNonQuery()

                    'record was added
                    gRowsAdded += 1

                End If

                ' Progress is reported only after the customer row was written. A failed record
                ' goes straight to the Catch, so the reported position can finish below
                ' gtotalRecord. The sum also includes whatever gRowsAdded and gRowsUpdated held
                ' before this call.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)


                ' Child totals are collected only for customers whose own row was written. The
                ' child passes below still walk every customer in the list, including those whose
                ' row failed. These sums are the totals passed with the per-customer counters in
                ' ChildRecordEvent.
                shipToAddressAmount += CustomerItem.shipToAddressRetList.Count
                ' Counts come from the lists on each Customer. Take two customers holding 2 and 3
                ' addresses, where the second customer's row fails: shipToAddressAmount ends at 2.
                ' The ship-to pass still writes both lists and reports 1/2 and 2/2, then 1/2, 2/2
                ' and 3/2.
                additionalContactAmount += CustomerItem.additionalContactList.Count
                ' additionalContactAmount sums only the customer-level lists. The lists held by
                ' each contact, which are written in the contacts pass, are not included.
                contactsAmount += CustomerItem.contactsRetList.Count
                additionalNotesAmount += CustomerItem.additionalNotesRetList.Count

            Catch ex As Exception
                ' insertMySQL holds the statement text with its @ placeholders, not the values. If
                ' the failure came from the existence check, it still holds the previous
                ' customer's statement. If it came from a conversion while the statement was being
                ' built, it holds a partial statement.
                glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & CustomerItem.ListID & ". " & insertMySQL & " " & ex.Message, gMyName, False)
                ' The failed customer is recorded here and the loop continues. Its row is not
                ' counted in gRowsAdded or gRowsUpdated, and RecordEvent is not raised for it.
                NewError(TableNameQB, "Populating MySQL", ex.Message, "")
            End Try

        Next

        '*****************************************************************
        'Done populating Customer, now do ShipToAddressRet, AdditionalContact, ContactsRet, AdditionalNotesRet if MySQL 
        'Our local tables only support these tables if we have customers because each addl table has a ListID key
        '*****************************************************************

        If gSupportSubTablesPopulate = True Then

            'populate shiptoaddressret

            For Each customerItem As Customer In _customerList

                ' A customer with no ship-to addresses only has its stored shiptoaddressret rows
                ' deleted, in the Else branch below.
                If customerItem.shipToAddressRetList.Count > 0 Then

                    ' Each customer in a child pass has its own Try, so one customer's failure is
                    ' logged and the next customer is still processed.
                    Try

                        'quit processing this response if cancel button was clicked
                        If (gCancel = True) Then
                            ' In the child passes, cancel is checked only for customers that have
                            ' entries in the current list. A cancel here also leaves every later
                            ' child pass unrun.
                            RaiseEvent CancelEvent()
                            ' By the time a child pass sees a cancel, every customer row is
                            ' written and the earlier child passes are complete. Only the current
                            ' and later customers of this pass, and every pass after it, are
                            ' skipped. The current customer's stored rows have not been deleted
                            ' yet.
                            Exit Sub
                        End If

                        ' This is called before the inserts, with the table name and the
                        ' customer's ListID. If an insert below fails, the Catch ends this
                        ' customer's list. The rows written before the failure stay, and the rest
                        ' are missing until the next run.
                        DeleteChildRecordFromDB("shiptoaddressret", customerItem.ListID)

                        ' ChildTableEvent with a table name marks the start of this customer's
                        ' child rows. The matching call with an empty name after the loop runs
                        ' only if every insert succeeded.
                        RaiseEvent ChildTableEvent("ShipToAddress")
                        ' StatusEvent here is raised once per customer that has addresses, not
                        ' once per address.
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")

                        'counts the shipToAddress records of this customer
                        Dim shipToAddressCounter As Long = 0

                        ' The addresses are written in list order, each with its own INSERT.
                        ' gCancel is not checked inside this loop, so once a customer's list
                        ' starts, it runs to its end or to its first failure.
                        For Each ShipToAddressItem As ShipToAddressRet In customerItem.shipToAddressRetList

                            shipToAddressCounter += 1
                            ' The counter restarts at 1 for each customer. The total covers all
                            ' customers. For two customers with 2 and 3 addresses, the events report
                            ' 1/5 and 2/5, then 1/5, 2/5 and 3/5.
                            RaiseEvent ChildRecordEvent(shipToAddressCounter, shipToAddressAmount)

                            insertFieldsMySQL = ""
                            insertValuesMySQL = ""

                            'built query to insert record into db

                            insertMySQL = "INSERT INTO shiptoaddressret ( "

                            ' A fresh command is built for each address so that its parameter list
                            ' starts empty, since @Name, @Addr1 and the other names repeat for
                            ' every address.
                            commandMySQL = New MySqlCommand

                            With commandMySQL

                                ' Name opens both lists without a comma, so the insert is valid
                                ' only when Name has text. The same rule holds for ContactName,
                                ' ListID and NoteID in the other child tables.
                                If ShipToAddressItem.Name <> "" Then
                                    ' With only Name, Addr1 and City present, the finished
                                    ' statement reads INSERT INTO shiptoaddressret (
                                    ' Name,Addr1,City ) VALUES ( @Name,@Addr1,@City ).
                                    .Parameters.AddWithValue("@Name", ShipToAddressItem.Name)
                                    insertFieldsMySQL += "Name"
                                    insertValuesMySQL += "@Name"
                                End If

                                If ShipToAddressItem.Addr1 <> "" Then
                                    .Parameters.AddWithValue("@Addr1", ShipToAddressItem.Addr1)
                                    insertFieldsMySQL += ",Addr1"
                                    insertValuesMySQL += ",@Addr1"
                                End If

                                If ShipToAddressItem.Addr2 <> "" Then
                                    .Parameters.AddWithValue("@Addr2", ShipToAddressItem.Addr2)
                                    insertFieldsMySQL += ",Addr2"
                                    insertValuesMySQL += ",@Addr2"
                                End If

                                If ShipToAddressItem.Addr3 <> "" Then
                                    .Parameters.AddWithValue("@Addr3", ShipToAddressItem.Addr3)
                                    insertFieldsMySQL += ",Addr3"
                                    insertValuesMySQL += ",@Addr3"
                                End If

                                If ShipToAddressItem.Addr4 <> "" Then
                                    .Parameters.AddWithValue("@Addr4", ShipToAddressItem.Addr4)
                                    insertFieldsMySQL += ",Addr4"
                                    insertValuesMySQL += ",@Addr4"
                                End If

                                If ShipToAddressItem.Addr5 <> "" Then
                                    .Parameters.AddWithValue("@Addr5", ShipToAddressItem.Addr5)
                                    insertFieldsMySQL += ",Addr5"
                                    insertValuesMySQL += ",@Addr5"
                                End If

                                If ShipToAddressItem.City <> "" Then
                                    .Parameters.AddWithValue("@City", ShipToAddressItem.City)
                                    insertFieldsMySQL += ",City"
                                    insertValuesMySQL += ",@City"
                                End If

                                If ShipToAddressItem.State <> "" Then
                                    .Parameters.AddWithValue("@State", ShipToAddressItem.State)
                                    insertFieldsMySQL += ",State"
                                    insertValuesMySQL += ",@State"
                                End If

                                If ShipToAddressItem.PostalCode <> "" Then
                                    .Parameters.AddWithValue("@PostalCode", ShipToAddressItem.PostalCode)
                                    insertFieldsMySQL += ",PostalCode"
                                    insertValuesMySQL += ",@PostalCode"
                                End If

                                If ShipToAddressItem.Country <> "" Then
                                    .Parameters.AddWithValue("@Country", ShipToAddressItem.Country)
                                    insertFieldsMySQL += ",Country"
                                    insertValuesMySQL += ",@Country"
                                End If

                                ' Notes here belongs to the ship-to address row. It is separate
                                ' from the customer's Notes column and from additionalnotesret.
                                If ShipToAddressItem.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", ShipToAddressItem.Notes)
                                    insertFieldsMySQL += ",Notes"
                                    insertValuesMySQL += ",@Notes"
                                End If

                                If ShipToAddressItem.DefaultShipTo <> "" Then
                                    ' Only "true" or "false" is accepted here. Any other text
                                    ' throws and ends this customer's addresses.
                                    .Parameters.AddWithValue("@DefaultShipTo", Convert.ToBoolean(ShipToAddressItem.DefaultShipTo))
                                    insertFieldsMySQL += ",DefaultShipTo"
                                    insertValuesMySQL += ",@DefaultShipTo"
                                End If

                                ' PARENT_IDKEY comes from the address item itself, not from
                                ' customerItem.ListID, and is left out when empty. The delete
                                ' above is called with the customer's ListID.
                                If ShipToAddressItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ShipToAddressItem.PARENT_IDKEY)
                                    insertFieldsMySQL += ",PARENT_IDKEY"
                                    insertValuesMySQL += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number and leaves the column
                                ' out of the insert. Any other value is sent as text, and the
                                ' server converts it to the column type.
                                If ShipToAddressItem.SeqNum <> -1 Then
                                    ' The test is against -1 alone, so a SeqNum of 0 is written as
                                    ' the text 0, and a value such as -2 is sent as the text -2.
                                    .Parameters.AddWithValue("@SeqNum", ShipToAddressItem.SeqNum.ToString)
                                    insertFieldsMySQL += ",SeqNum"
                                    insertValuesMySQL += ",@SeqNum"
                                End If

                                'finish the query
                                insertMySQL = insertMySQL + insertFieldsMySQL & " ) VALUES ( " & insertValuesMySQL & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = insertMySQL

                            End With

                            'execute insert
                            commandMySQL.ExecuteNonQuery()

                        Next

                        ' A customer whose addresses all insert raises one start event and one end
                        ' event, so three such customers give three ChildTableEvent pairs during
                        ' this pass.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The Try wraps the whole address list, so one failed address ends this
                        ' customer's remaining addresses but not the pass.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerItem.ListID & ". " & insertMySQL & " " & ex.Message, gMyName, False)
                        ' NewError receives only the exception message. The ListID and the
                        ' statement text go only to the log entry just above.
                        NewError(TableNameQB, "Populating MySQL", ex.Message, "")
                    End Try

                Else

                    ' This call sits outside the Try and has no cancel check before it. An
                    ' exception from it is not handled in this method, so it ends the whole call
                    ' with the remaining customers and passes unrun. A cancel is also not noticed
                    ' while consecutive customers without addresses are being cleared.
                    DeleteChildRecordFromDB("shiptoaddressret", customerItem.ListID)

                End If

            Next

            'populate additionalcontactret

            For Each customerItem As Customer In _customerList

                ' A customer with no additional contacts only has its customer-level rows
                ' deleted, in the Else branch below.
                If customerItem.additionalContactList.Count > 0 Then

                    ' This pass starts only after the ship-to pass has visited every customer, so
                    ' a customer's additional contacts are always written after its ship-to
                    ' addresses.
                    Try

                        'quit processing this response if cancel button was clicked
                        If (gCancel = True) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This pass and the nested loop in the contacts pass both insert into
                        ' additionalcontactret. This call passes the customer's ListID. The nested
                        ' call passes each contact's ListID and runs later, during the contacts
                        ' pass.
                        DeleteChildRecordFromDB("additionalcontactret", customerItem.ListID)

                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        'counts the additionalContact records of this customer
                        Dim additionalContactCounter As Long = 0

                        ' Each entry is a separate INSERT with its own command, written in list
                        ' order.
                        For Each AdditionalContactItem As AdditionalContact In customerItem.additionalContactList

                            ' The counter restarts for each customer, while
                            ' additionalContactAmount is the total across customers, as in the
                            ' ship-to pass.
                            additionalContactCounter += 1
                            RaiseEvent ChildRecordEvent(additionalContactCounter, additionalContactAmount)

                            insertFieldsMySQL = ""
                            insertValuesMySQL = ""

                            insertMySQL = "INSERT INTO additionalcontactret ( "

                            commandMySQL = New MySqlCommand

                            With commandMySQL

                                .Parameters.Clear()

                                ' For an entry with only ContactName and ContactValue, the
                                ' statement reads INSERT INTO additionalcontactret (
                                ' ContactName,ContactValue ) VALUES ( @ContactName,@ContactValue
                                ' ).
                                If AdditionalContactItem.ContactName <> "" Then
                                    .Parameters.AddWithValue("@ContactName", AdditionalContactItem.ContactName)
                                    insertFieldsMySQL += "ContactName"
                                    insertValuesMySQL += "@ContactName"
                                End If

                                If AdditionalContactItem.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", AdditionalContactItem.ContactValue)
                                    insertFieldsMySQL += ",ContactValue"
                                    insertValuesMySQL += ",@ContactValue"
                                End If

                                ' PARENT_IDKEY is copied from the entry, not filled in from the
                                ' customer, so the stored link is whatever the entry already
                                ' carries. It is omitted when empty.
                                If AdditionalContactItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", AdditionalContactItem.PARENT_IDKEY)
                                    insertFieldsMySQL += ",PARENT_IDKEY"
                                    insertValuesMySQL += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out of the insert, and any
                                ' other value is sent as text.
                                If AdditionalContactItem.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", AdditionalContactItem.SeqNum.ToString)
                                    insertFieldsMySQL += ",SeqNum"
                                    insertValuesMySQL += ",@SeqNum"
                                End If

                                'finish the query
                                insertMySQL = insertMySQL + insertFieldsMySQL & " ) VALUES ( " & insertValuesMySQL & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = insertMySQL

                            End With

                            'execute insert
                            commandMySQL.ExecuteNonQuery()

                        Next

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerItem.ListID & ". " & insertMySQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL", ex.Message, "")
                    End Try

                Else

                    ' As in the ship-to pass, this delete is outside the Try, so an exception from
                    ' it leaves the method entirely with the remaining passes unrun.
                    DeleteChildRecordFromDB("additionalcontactret", customerItem.ListID)

                End If

            Next

            'populate contactsret

            For Each customerItem As Customer In _customerList

                ' A customer with no contacts only has its contactsret rows deleted, in the Else
                ' branch below, and skips the nested deletes and inserts for contact-level
                ' additional contacts.
                If customerItem.contactsRetList.Count > 0 Then

                    Try

                        'quit processing this response if cancel button was clicked
                        If (gCancel = True) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' contactsret rows are cleared once by the customer's ListID, before any
                        ' contact is rewritten. The additionalcontactret deletes for the contacts
                        ' happen later, inside the loop, one per contact, each after that
                        ' contact's own insert.
                        DeleteChildRecordFromDB("contactsret", customerItem.ListID)

                        RaiseEvent ChildTableEvent("ContactsRet")
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        'counts the contacts records of this customer
                        Dim contactsCounter As Long = 0

                        ' The contacts row is inserted first, then its nested additional contacts,
                        ' so a contact whose own insert fails gets none of them.
                        For Each ContactsRetItem As ContactsRet In customerItem.contactsRetList

                            contactsCounter += 1
                            ' Only contacts advance this counter, against contactsAmount. The
                            ' nested entries written after each contact raise no progress event.
                            RaiseEvent ChildRecordEvent(contactsCounter, contactsAmount)

                            insertFieldsMySQL = ""
                            insertValuesMySQL = ""

                            'built query to insert record into db

                            insertMySQL = "INSERT INTO contactsret ( "

                            commandMySQL = New MySqlCommand

                            With commandMySQL

                                ' ListID opens the column list without a comma, so the insert is
                                ' valid only when the contact has a ListID.
                                If ContactsRetItem.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", ContactsRetItem.ListID)
                                    insertFieldsMySQL += "ListID"
                                    insertValuesMySQL += "@ListID"
                                End If

                                ' Contact timestamps are read with the current culture. An
                                ' unreadable one throws and ends this customer's remaining
                                ' contacts.
                                If ContactsRetItem.TimeCreated <> "" Then
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ContactsRetItem.TimeCreated))
                                    insertFieldsMySQL += ",TimeCreated"
                                    insertValuesMySQL += ",@TimeCreated"
                                End If

                                If ContactsRetItem.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ContactsRetItem.TimeModified))
                                    insertFieldsMySQL += ",TimeModified"
                                    insertValuesMySQL += ",@TimeModified"
                                End If

                                If ContactsRetItem.EditSequence <> "" Then
                                    .Parameters.AddWithValue("@EditSequence", ContactsRetItem.EditSequence)
                                    insertFieldsMySQL += ",EditSequence"
                                    insertValuesMySQL += ",@EditSequence"
                                End If

                                ' Contact, Salutation and the name fields below are each left out
                                ' when empty, so a contact row holds only the columns the source
                                ' filled.
                                If ContactsRetItem.Contact <> "" Then
                                    .Parameters.AddWithValue("@Contact", ContactsRetItem.Contact)
                                    insertFieldsMySQL += ",Contact"
                                    insertValuesMySQL += ",@Contact"
                                End If

                                If ContactsRetItem.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", ContactsRetItem.Salutation)
                                    insertFieldsMySQL += ",Salutation"
                                    insertValuesMySQL += ",@Salutation"
                                End If

                                If ContactsRetItem.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", ContactsRetItem.FirstName)
                                    insertFieldsMySQL += ",FirstName"
                                    insertValuesMySQL += ",@FirstName"
                                End If

                                If ContactsRetItem.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", ContactsRetItem.MiddleName)
                                    insertFieldsMySQL += ",MiddleName"
                                    insertValuesMySQL += ",@MiddleName"
                                End If

                                If ContactsRetItem.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", ContactsRetItem.LastName)
                                    insertFieldsMySQL += ",LastName"
                                    insertValuesMySQL += ",@LastName"
                                End If

                                ' JobTitle on a contact is written to contactsret only. It is
                                ' separate from the customer's JobTitle column written earlier.
                                If ContactsRetItem.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", ContactsRetItem.JobTitle)
                                    insertFieldsMySQL += ",JobTitle"
                                    insertValuesMySQL += ",@JobTitle"
                                End If

                                If ContactsRetItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ContactsRetItem.PARENT_IDKEY)
                                    insertFieldsMySQL += ",PARENT_IDKEY"
                                    insertValuesMySQL += ",@PARENT_IDKEY"
                                End If

                                If ContactsRetItem.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", ContactsRetItem.SeqNum.ToString)
                                    insertFieldsMySQL += ",SeqNum"
                                    insertValuesMySQL += ",@SeqNum"
                                End If

                                'finish the query
                                insertMySQL = insertMySQL + insertFieldsMySQL & " ) VALUES ( " & insertValuesMySQL & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = insertMySQL

                            End With

                            'execute insert
                            commandMySQL.ExecuteNonQuery()

                            'now populate the additionalcontactrefs subtable if it exists

                            DeleteChildRecordFromDB("additionalcontactret", ContactsRetItem.ListID)

                            ' The delete just above runs for every contact, whether or not the
                            ' contact has additional contacts, and uses the contact's ListID
                            ' rather than the customer's. A failure in this loop goes to the same
                            ' Catch, which ends the rest of this customer's contacts and their
                            ' entries. ChildRecordEvent counts only contacts, not these entries.
                            For Each AdditionalContactRetItem As AdditionalContact In ContactsRetItem.additionalContactList

                                ' These two lists are reset for each nested entry after the
                                ' contact's own statement has already run, so reusing them here
                                ' cannot affect the contact row.
                                insertFieldsMySQL = ""
                                insertValuesMySQL = ""

                                ' insertMySQL now holds the nested statement, so a failure from
                                ' here on logs this text rather than the contact's INSERT.
                                insertMySQL = "INSERT INTO additionalcontactret ( "

                                commandMySQL = New MySqlCommand

                                With commandMySQL

                                    ' The nested statement names the same four columns as the
                                    ' customer-level pass: ContactName, ContactValue, PARENT_IDKEY
                                    ' and SeqNum. Each is included only when present.
                                    If AdditionalContactRetItem.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", AdditionalContactRetItem.ContactName)
                                        insertFieldsMySQL += "ContactName"
                                        insertValuesMySQL += "@ContactName"
                                    End If

                                    If AdditionalContactRetItem.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", AdditionalContactRetItem.ContactValue)
                                        insertFieldsMySQL += ",ContactValue"
                                        insertValuesMySQL += ",@ContactValue"
                                    End If

                                    ' PARENT_IDKEY is the nested entry's own value. The delete
                                    ' just before this loop was called with the contact's ListID,
                                    ' not with this field.
                                    If AdditionalContactRetItem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", AdditionalContactRetItem.PARENT_IDKEY)
                                        insertFieldsMySQL += ",PARENT_IDKEY"
                                        insertValuesMySQL += ",@PARENT_IDKEY"
                                    End If

                                    If AdditionalContactRetItem.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", AdditionalContactRetItem.SeqNum.ToString)
                                        insertFieldsMySQL += ",SeqNum"
                                        insertValuesMySQL += ",@SeqNum"
                                    End If

                                    'finish the query
                                    insertMySQL = insertMySQL + insertFieldsMySQL & " ) VALUES ( " & insertValuesMySQL & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = insertMySQL

                                End With

                                'execute insert
                                commandMySQL.ExecuteNonQuery()

                            Next

                        Next

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged ListID is the customer's, even when the failing insert was
                        ' for a contact or one of its nested additional contacts.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerItem.ListID & ". " & insertMySQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL", ex.Message, "")
                    End Try

                Else

                    ' Like the other Else branches, this delete is outside the Try, so an
                    ' exception from it ends the method.
                    DeleteChildRecordFromDB("contactsret", customerItem.ListID)

                End If

            Next

            'populate additionalnotesret

            For Each customerItem As Customer In _customerList

                ' A customer with no notes only has its stored additionalnotesret rows deleted, in
                ' the Else branch below.
                If customerItem.additionalNotesRetList.Count > 0 Then

                    ' The notes pass is the last one, so a cancel seen here leaves only notes
                    ' unwritten, for this customer and the later ones.
                    Try

                        'quit processing this response if cancel button was clicked
                        If (gCancel = True) Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If


                        ' For customers that have notes, this is called before any note is
                        ' inserted.
                        DeleteChildRecordFromDB("additionalnotesret", customerItem.ListID)

                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        'counts the additionalNotes records of this customer
                        Dim additionalNotesCounter As Long = 0

                        ' Each note is a separate INSERT. A failure ends the remaining notes for
                        ' this customer only.
                        For Each AdditionalNotesRetItem As AdditionalNotesRet In customerItem.additionalNotesRetList

                            additionalNotesCounter += 1
                            RaiseEvent ChildRecordEvent(additionalNotesCounter, additionalNotesAmount)

                            insertFieldsMySQL = ""
                            insertValuesMySQL = ""

                            'built query to insert record into db

                            insertMySQL = "INSERT INTO additionalnotesret ( "

                            ' A new command for each note starts with an empty parameter list, so
                            ' @NoteID and the other names are never added twice.
                            commandMySQL = New MySqlCommand

                            With commandMySQL

                                .Parameters.Clear()

                                If AdditionalNotesRetItem.NoteID <> "" Then
                                    ' NoteID must be whole-number text in the Int32 range.
                                    ' Anything else throws and ends this customer's notes.
                                    .Parameters.AddWithValue("@NoteID", Int32.Parse(AdditionalNotesRetItem.NoteID))
                                    ' With NoteID 5, a note text and SeqNum 0, the statement reads
                                    ' INSERT INTO additionalnotesret ( NoteID,Notes,SeqNum )
                                    ' VALUES ( @NoteID,@Notes,@SeqNum ). The 5 is bound as an
                                    ' integer and the 0 as the text 0.
                                    insertFieldsMySQL += "NoteID"
                                    insertValuesMySQL += "@NoteID"
                                End If

                                If AdditionalNotesRetItem.DateNote <> "" Then
                                    ' DateNote is read with the current culture. Unreadable text
                                    ' throws and ends this customer's remaining notes.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(AdditionalNotesRetItem.DateNote))
                                    insertFieldsMySQL += ",DateNote"
                                    insertValuesMySQL += ",@DateNote"
                                End If

                                If AdditionalNotesRetItem.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", AdditionalNotesRetItem.Notes)
                                    insertFieldsMySQL += ",Notes"
                                    insertValuesMySQL += ",@Notes"
                                End If

                                If AdditionalNotesRetItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", AdditionalNotesRetItem.PARENT_IDKEY)
                                    insertFieldsMySQL += ",PARENT_IDKEY"
                                    insertValuesMySQL += ",@PARENT_IDKEY"
                                End If

                                If AdditionalNotesRetItem.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", AdditionalNotesRetItem.SeqNum.ToString)
                                    insertFieldsMySQL += ",SeqNum"
                                    insertValuesMySQL += ",@SeqNum"
                                End If

                                'finish the query
                                insertMySQL = insertMySQL + insertFieldsMySQL & " ) VALUES ( " & insertValuesMySQL & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = insertMySQL

                            End With

                            'execute insert
                            commandMySQL.ExecuteNonQuery()

                        Next

                        ' An empty name closes this customer's notes. When the last customer in
                        ' the list has notes that all insert, this is the final event the method
                        ' raises.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' insertMySQL shows the last statement built, which can belong to an
                        ' earlier note of this customer if the failure came during a conversion.
                        glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerItem.ListID & ". " & insertMySQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL", ex.Message, "")
                    End Try

                Else

                    ' This is the final Else branch. Like the others, it runs outside the Try and
                    ' without a cancel check.
                    DeleteChildRecordFromDB("additionalnotesret", customerItem.ListID)

                End If

            Next

        End If

    End Sub

#End Region

End Class
