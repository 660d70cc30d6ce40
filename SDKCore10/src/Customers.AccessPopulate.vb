Imports System.Data.OleDb


Partial Public Class Customers

#Region "Public Methods"
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Writes each customer in the list to the Access customer table, updating when a row with its
    ''' ListID exists and inserting otherwise. Afterwards, when sub-tables are enabled, it rewrites
    ''' ship-to addresses, additional contacts, contacts and additional notes in separate passes
    ''' over the whole list. Each customer and each child batch has its own Try, so one failure is
    ''' logged and the rest still run. A cancel returns at once from whichever pass is running.
    ''' </summary>
    Private Sub AccessPopulate(_customerList As List(Of SDKCore10.Customer))

        ' cmd only ever holds the existence query. The UPDATE, INSERT and child statements are all
        ' built in sql, so changing the lookup means editing this text and the single @ListID
        ' parameter bound to it.
        Dim cmd As String = ""
        ' sql is shared by the customer loop and all four child passes, and every Catch appends it
        ' to the log entry. It is not reset before the existence check or before a child delete,
        ' so a failure at either point logs the statement left over from the previous customer, or
        ' "" when nothing has been built yet in this call.
        Dim sql As String = ""
        ' sqlCriteria collects the comma-joined @placeholders that go between "VALUES (" and ")".
        ' Only the INSERT paths build it; the UPDATE path puts name=@name pairs straight into sql
        ' and leaves this variable untouched.
        Dim sqlCriteria As String = ""
        ' sqlEqualList collects the column names for the same INSERT, one entry per placeholder in
        ' sqlCriteria. The two strings must grow together. Appending to one and not the other
        ' produces a statement whose column and value counts differ, and the database rejects it
        ' when ExecuteNonQuery runs.
        Dim sqlEqualList As String = ""
        ' Object, because ExecuteScalar returns Object and the comparison with 0 below works on
        ' whatever numeric type the provider returns for COUNT(*).
        Dim Count As Object = 0

        ' Running total of ship-to items, summed only over customers whose own row was written in
        ' the first loop. It is local and starts at 0 on each call, and its only use is as the
        ' second argument of ChildRecordEvent in the ship-to pass.
        Dim shipToAddressCount As Long = 0
        ' Counts only the customer-level additional contacts. Additional contacts nested under a
        ' contact are inserted in the contacts pass and are not part of this total.
        Dim additionalContactRefCount As Long = 0
        ' Counts contact items, one per contactsret row, not the additional contacts that each
        ' contact carries.
        Dim contactsRetCount As Long = 0
        ' Counts additional-note items and is the denominator for the notes pass. All four totals
        ' are complete before any child pass starts, because they are summed only in the first
        ' loop.
        Dim additionalNotesRetCount As Long = 0

        ' Each customer is written in its own Try. A bad value or a failed statement affects only
        ' that customer, and the loop goes on to the next.
        For Each cust In _customerList
            ' The Try also covers the progress event and the child-count totals after the write. A
            ' customer that fails anywhere raises no RecordEvent and adds nothing to the four
            ' totals, so listeners get no event at all for it.
            Try
                ' The same status text is raised for every customer, and it is raised before the
                ' cancel check. It is therefore also the last status listeners receive when a
                ' cancel is honoured here.
                RaiseEvent StatusEvent("Sending to database: Customer")

                ' Checked once per customer before any statement for it is built. A customer
                ' already being written completes first, and returning here skips every
                ' child-table pass.
                If gCancel = True Then
                    ' Listeners get CancelEvent and nothing more: no RecordEvent and no
                    ' ChildTableEvent("") follow it. gCancel is not reset here, so it is still
                    ' True when control returns to the caller.
                    RaiseEvent CancelEvent()
                    ' Returning leaves the rows written earlier in this call in place and counted
                    ' in gRowsAdded or gRowsUpdated. Later customers get neither a parent row nor
                    ' child rows.
                    Return
                End If


                ' The existence check runs only when one of these three globals asks for it. Count
                ' starts at 0 and nothing else here assigns it. So when none of the flags is set,
                ' every customer takes the INSERT path without looking up the table.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    'Does the same criteria record already exist?
                    cmd = "SELECT COUNT(*) FROM customer WHERE ListID = @ListID"
                    ' commandAccess is a member, not a local, so each lookup replaces whatever
                    ' command the previous statement left in it. Unlike the UPDATE and INSERT
                    ' commands, this one gets its connection in the constructor, so oConnAccess
                    ' has to be open before the first customer is checked.
                    commandAccess = New OleDbCommand(cmd, oConnAccess)
                    ' The ListID goes in as a parameter rather than being pasted into the text, so
                    ' quotes or other characters in it do not change the query. ExecuteScalar then
                    ' returns the single row count, which picks the branch below.
                    commandAccess.Parameters.AddWithValue("@ListID", cust.ListID)
                    ' ListID is the only match key: a count above 0 means update, 0 means insert.
                    ' The check does not use Name or FullName.
                    Count = commandAccess.ExecuteScalar
                End If

                'UPDATE
                If Count > 0 Then
                    ' OleDb binds parameters by position, not by name, so the @names in the SET
                    ' list are only placeholders. Every AddWithValue below has to run in the same
                    ' order as the text it appends to sql. Moving, adding or dropping one field
                    ' means keeping its parameter call and its SET fragment together, or values
                    ' land in the wrong columns.
                    sql = "UPDATE customer Set "
                    ' A fresh command for the UPDATE, created with no text and no connection. Its
                    ' parameter collection starts empty, so the @ListID bound for the existence
                    ' query, which belongs to the previous command object, does not leak into this
                    ' statement.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        'customer
                        If cust.TimeCreated <> "" Then
                            ' TimeCreated opens the SET list with no leading comma, and every
                            ' later field brings its own comma. Example with TimeCreated,
                            ' TimeModified and Name set: "UPDATE customer Set
                            ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,Name=@Name,ClassRef_ListID=@ClassRef_ListID,...".
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cust.TimeCreated))
                            sql = sql & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified, EditSequence, Name and FullName follow the same
                        ' keep-when-empty rule as TimeCreated: an empty value adds neither a
                        ' parameter nor a fragment, and the stored column is untouched. If
                        ' TimeCreated was empty, this comma-led fragment becomes the first in the
                        ' list, and the Replace after the LSData block removes the stray comma.
                        If cust.TimeModified <> "" Then
                            ' Text the current culture cannot read as a date throws
                            ' FormatException. The customer then gets no UPDATE at all, because
                            ' nothing is executed until every field has been bound.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cust.TimeModified))
                            sql = sql & ",TimeModified=@TimeModified"
                        End If
                        If cust.EditSequence <> "" Then
                            ' EditSequence is bound as the raw string with no conversion, so
                            ' whatever text the source sends is stored unchanged.
                            .Parameters.AddWithValue("@EditSequence", cust.EditSequence)
                            sql = sql & ",EditSequence=@EditSequence"
                        End If
                        If cust.Name <> "" Then
                            ' Name and FullName are separate columns with separate tests. A source
                            ' that sends only FullName updates FullName and leaves the stored Name
                            ' as it was.
                            .Parameters.AddWithValue("@Name", cust.Name)
                            sql = sql & ",Name=@Name"
                        End If
                        If cust.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", cust.FullName)
                            sql = sql & ",FullName=@FullName"
                        End If
                        If cust.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false" in any letter case,
                            ' with surrounding spaces allowed. Any other text, such as "1", throws
                            ' FormatException and sends this customer to the Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(cust.IsActive))
                            sql = sql & ",IsActive=@IsActive"
                        End If
                        If cust.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", cust.ClassRef_ListID)
                        Else
                            ' In the UPDATE, empty fields follow two rules. Reference fields,
                            ' names, addresses, phones, balances, custom fields and similar fields
                            ' are written as NULL, so a value cleared at the source is also
                            ' cleared locally. Fields added only when non-empty (TimeCreated,
                            ' Name, Sublevel, card expiry, job dates, ExternalGUID, UserData and
                            ' others) keep the stored value when the source sends nothing.
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        ' The SET fragment is appended after the If and outside both branches, so
                        ' exactly one parameter and one placeholder are added whichever branch
                        ' runs. Because this fragment is unconditional, the SET list always holds
                        ' at least this column, even when every keep-when-empty field before it
                        ' was skipped.
                        sql = sql & ",ClassRef_ListID=@ClassRef_ListID"
                        If cust.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", cust.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ClassRef_FullName=@ClassRef_FullName"
                        ' ParentRef_ListID and ParentRef_FullName are set or cleared
                        ' independently. A source that carries only the parent's ListID writes
                        ' that value and sets ParentRef_FullName to NULL.
                        If cust.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", cust.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ParentRef_ListID=@ParentRef_ListID"
                        If cust.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", cust.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ParentRef_FullName=@ParentRef_FullName"
                        If cust.Sublevel <> "" Then
                            ' Int32.Parse throws FormatException on non-numeric text and
                            ' OverflowException above 2147483647. Either one aborts this
                            ' customer's update.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(cust.Sublevel))
                            ' Sublevel keeps its stored value when the source sends none, unlike
                            ' the ParentRef pair above. So clearing a customer's parent at the
                            ' source nulls both ParentRef columns but leaves the old Sublevel in
                            ' place unless a new one arrives.
                            sql = sql & ",Sublevel=@Sublevel"
                        End If
                        ' CompanyName opens the block of name columns: CompanyName, Salutation,
                        ' FirstName, MiddleName, LastName, Suffix and PrintAs. Each of them is
                        ' cleared to NULL when empty, unlike Name and FullName above, which are
                        ' kept.
                        If cust.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", cust.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", Convert.DBNull)
                        End If
                        sql = sql & ",CompanyName=@CompanyName"
                        If cust.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", cust.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        sql = sql & ",Salutation=@Salutation"
                        If cust.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", cust.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        sql = sql & ",FirstName=@FirstName"
                        If cust.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", cust.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        sql = sql & ",MiddleName=@MiddleName"
                        If cust.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", cust.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        sql = sql & ",LastName=@LastName"
                        If cust.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", cust.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", Convert.DBNull)
                        End If
                        sql = sql & ",Suffix=@Suffix"
                        If cust.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", cust.PrintAs)
                        Else
                            .Parameters.AddWithValue("@PrintAs", Convert.DBNull)
                        End If
                        sql = sql & ",PrintAs=@PrintAs"
                        ' The ten bill-address columns, Addr1 to Addr5, City, State, PostalCode,
                        ' Country and Note, are each set or cleared on their own. Example: a
                        ' source with only Addr1 and City writes those two and sets the other
                        ' eight to NULL.
                        If cust.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", cust.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Addr1=@BillAddress_Addr1"
                        If cust.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", cust.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Addr2=@BillAddress_Addr2"
                        If cust.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", cust.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Addr3=@BillAddress_Addr3"
                        If cust.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", cust.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Addr4=@BillAddress_Addr4"
                        If cust.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", cust.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Addr5=@BillAddress_Addr5"
                        If cust.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", cust.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_City=@BillAddress_City"
                        If cust.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", cust.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_State=@BillAddress_State"
                        If cust.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", cust.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        If cust.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", cust.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Country=@BillAddress_Country"
                        If cust.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", cust.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sql = sql & ",BillAddress_Note=@BillAddress_Note"
                        ' These ShipAddress columns live on the customer row itself. They are
                        ' separate from the shiptoaddressret rows, which are rewritten in the
                        ' ship-to pass only after every customer row has been handled.
                        If cust.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", cust.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If cust.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", cust.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If cust.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", cust.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If cust.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", cust.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If cust.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", cust.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If cust.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", cust.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_City=@ShipAddress_City"
                        If cust.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", cust.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_State=@ShipAddress_State"
                        If cust.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", cust.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If cust.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", cust.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Country=@ShipAddress_Country"
                        If cust.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", cust.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sql = sql & ",ShipAddress_Note=@ShipAddress_Note"
                        ' Phone, Mobile, Pager, AltPhone, Fax and Email are bound as plain text
                        ' with no format check, and each one is stored as NULL when empty.
                        If cust.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", cust.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        sql = sql & ",Phone=@Phone"
                        If cust.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", cust.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        sql = sql & ",Mobile=@Mobile"
                        If cust.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", cust.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        sql = sql & ",Pager=@Pager"
                        If cust.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", cust.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        sql = sql & ",AltPhone=@AltPhone"
                        If cust.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", cust.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        sql = sql & ",Fax=@Fax"
                        If cust.Email <> "" Then
                            .Parameters.AddWithValue("@Email", cust.Email)
                        Else
                            .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        sql = sql & ",Email=@Email"
                        ' Contact and AltContact are text columns on the customer row. The
                        ' contactsret rows written in a later pass come from contactsRetList, not
                        ' from these two fields.
                        If cust.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", cust.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", Convert.DBNull)
                        End If
                        sql = sql & ",Contact=@Contact"
                        If cust.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", cust.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", Convert.DBNull)
                        End If
                        sql = sql & ",AltContact=@AltContact"
                        ' Each reference in this statement is a pair of columns, a ListID and a
                        ' FullName, and each half follows the set-or-NULL rule by itself. Nothing
                        ' here fills one half from the other, so a source that sends only the
                        ' FullName leaves a NULL ListID.
                        If cust.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", cust.CustomerTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",CustomerTypeRef_ListID=@CustomerTypeRef_ListID"
                        If cust.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", cust.CustomerTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",CustomerTypeRef_FullName=@CustomerTypeRef_FullName"
                        If cust.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", cust.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",TermsRef_ListID=@TermsRef_ListID"
                        If cust.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", cust.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",TermsRef_FullName=@TermsRef_FullName"
                        If cust.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", cust.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        If cust.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", cust.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        If cust.Balance <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture, so "1234.50" is
                            ' read as 1234.5 whatever the current culture is. The same applies to
                            ' TotalBalance and CreditLimit.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(cust.Balance, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            ' An empty Balance is stored as NULL, not as 0, so a blank balance at
                            ' the source reads back as NULL after an update.
                            .Parameters.AddWithValue("@Balance", Convert.DBNull)
                        End If
                        sql = sql & ",Balance=@Balance"
                        If cust.OpenBalanceDate <> "" Then
                            ' Convert.ToDateTime also uses the current culture, so the date text
                            ' must be in a form that culture accepts. An empty OpenBalanceDate
                            ' clears the stored date rather than keeping it.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(cust.OpenBalanceDate))
                        Else
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.DBNull)
                        End If
                        sql = sql & ",OpenBalanceDate=@OpenBalanceDate"
                        ' TotalBalance uses the same invariant parse. A comma is read as a group
                        ' separator and a leading minus is allowed, so "1,234.50" gives 1234.50
                        ' and "-25.00" gives -25.00. Text such as "abc" throws and the customer is
                        ' skipped.
                        If cust.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(cust.TotalBalance, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@TotalBalance", Convert.DBNull)
                        End If
                        sql = sql & ",TotalBalance=@TotalBalance"
                        ' SalesTaxCodeRef and ItemSalesTaxRef are two independent reference pairs.
                        ' Each half is cleared to NULL when the source leaves it empty, and
                        ' neither pair affects the other.
                        If cust.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", cust.SalesTaxCodeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        If cust.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", cust.SalesTaxCodeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        If cust.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", cust.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        If cust.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", cust.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        ' SalesTaxCountry is stored as text exactly as given, and it is cleared to
                        ' NULL when empty.
                        If cust.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", cust.SalesTaxCountry)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCountry", Convert.DBNull)
                        End If
                        sql = sql & ",SalesTaxCountry=@SalesTaxCountry"
                        ' ResaleNumber and AccountNumber are bound as strings, not numbers, so a
                        ' value such as "00123" is passed with its leading zeros intact.
                        If cust.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", cust.ResaleNumber)
                        Else
                            .Parameters.AddWithValue("@ResaleNumber", Convert.DBNull)
                        End If
                        sql = sql & ",ResaleNumber=@ResaleNumber"
                        If cust.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", cust.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        sql = sql & ",AccountNumber=@AccountNumber"
                        ' CreditLimit follows the Balance rules: an invariant-culture decimal when
                        ' present and NULL when empty. Text that does not parse throws before the
                        ' statement runs, so the customer's stored row is not changed at all.
                        If cust.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(cust.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@CreditLimit", Convert.DBNull)
                        End If
                        sql = sql & ",CreditLimit=@CreditLimit"
                        ' The PFDPaymentMethodRef pair is set or cleared like the other
                        ' references. CreditCardNumber, which follows, is also cleared when empty.
                        If cust.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", cust.PFDPaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",PFDPaymentMethodRef_ListID=@PFDPaymentMethodRef_ListID"
                        If cust.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", cust.PFDPaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",PFDPaymentMethodRef_FullName=@PFDPaymentMethodRef_FullName"
                        If cust.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", cust.CreditCardNumber)
                        Else
                            .Parameters.AddWithValue("@CreditCardNumber", Convert.DBNull)
                        End If
                        sql = sql & ",CreditCardNumber=@CreditCardNumber"
                        If cust.ExpirationMonth <> "" Then
                            ' The card expiry fields, NameOnCard and the card address fields
                            ' follow the keep-when-empty rule, unlike CreditCardNumber just above,
                            ' which is cleared to NULL when empty.
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(cust.ExpirationMonth))
                            sql = sql & ",ExpirationMonth=@ExpirationMonth"
                        End If
                        If cust.ExpirationYear <> "" Then
                            ' ExpirationYear uses the same Int32.Parse as the month. Leading
                            ' zeros, a sign and surrounding spaces are accepted, so " 07 " gives
                            ' 7, while "7.0" throws and the customer is skipped.
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(cust.ExpirationYear))
                            sql = sql & ",ExpirationYear=@ExpirationYear"
                        End If
                        If cust.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", cust.NameOnCard)
                            sql = sql & ",NameOnCard=@NameOnCard"
                        End If
                        If cust.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", cust.CreditCardAddress)
                            sql = sql & ",CreditCardAddress=@CreditCardAddress"
                        End If
                        If cust.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", cust.CreditCardPostalCode)
                            sql = sql & ",CreditCardPostalCode=@CreditCardPostalCode"
                        End If
                        If cust.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", cust.JobStatus)
                        Else
                            ' JobStatus is cleared when empty, but the three job dates and JobDesc
                            ' that follow are kept when empty.
                            .Parameters.AddWithValue("@JobStatus", Convert.DBNull)
                        End If
                        sql = sql & ",JobStatus=@JobStatus"
                        If cust.JobStartDate <> "" Then
                            ' Because an empty JobStartDate adds nothing, a job date can be set or
                            ' changed by a later run of this method but never cleared by one. The
                            ' same holds for JobProjectedEndDate, JobEndDate and JobDesc.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(cust.JobStartDate))
                            sql = sql & ",JobStartDate=@JobStartDate"
                        End If
                        If cust.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(cust.JobProjectedEndDate))
                            sql = sql & ",JobProjectedEndDate=@JobProjectedEndDate"
                        End If
                        If cust.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(cust.JobEndDate))
                            sql = sql & ",JobEndDate=@JobEndDate"
                        End If
                        If cust.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", cust.JobDesc)
                            sql = sql & ",JobDesc=@JobDesc"
                        End If
                        ' JobTypeRef is cleared like the other references, even though the job
                        ' dates and JobDesc just above are kept when empty. A run can therefore
                        ' null the job type while the job description stays.
                        If cust.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", cust.JobTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@JobTypeRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",JobTypeRef_ListID=@JobTypeRef_ListID"
                        If cust.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", cust.JobTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@JobTypeRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",JobTypeRef_FullName=@JobTypeRef_FullName"
                        ' This is the single Notes column on the customer row, and it is cleared
                        ' when empty. The separate note items in additionalNotesRetList go to
                        ' additionalnotesret in the last pass.
                        If cust.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", cust.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sql = sql & ",Notes=@Notes"
                        ' The PriceLevelRef pair, and the CurrencyRef pair further down, are
                        ' cleared half by half like every other reference in this statement.
                        If cust.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", cust.PriceLevelRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",PriceLevelRef_ListID=@PriceLevelRef_ListID"
                        If cust.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", cust.PriceLevelRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",PriceLevelRef_FullName=@PriceLevelRef_FullName"
                        If cust.ExternalGUID <> "" Then
                            ' ExternalGUID is only ever overwritten with a non-empty value. An
                            ' empty one keeps the stored GUID.
                            .Parameters.AddWithValue("@ExternalGUID", cust.ExternalGUID)
                            sql = sql & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' TaxRegistrationNumber is cleared to NULL when empty, while ExternalGUID
                        ' just above is kept. The two fields sit side by side but follow opposite
                        ' rules.
                        If cust.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", cust.TaxRegistrationNumber)
                        Else
                            .Parameters.AddWithValue("@TaxRegistrationNumber", Convert.DBNull)
                        End If
                        sql = sql & ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        If cust.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", cust.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sql = sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If cust.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", cust.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sql = sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' DeliveryMethod and PreferredDeliveryMethod are two columns with their
                        ' own tests. Setting one never fills the other, and each is cleared on its
                        ' own.
                        If cust.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", cust.DeliveryMethod)
                        Else
                            .Parameters.AddWithValue("@DeliveryMethod", Convert.DBNull)
                        End If
                        sql = sql & ",DeliveryMethod=@DeliveryMethod"
                        ' This JobTitle belongs to the customer row. Each contact's JobTitle is
                        ' written separately, to contactsret, in the contacts pass.
                        If cust.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", cust.JobTitle)
                        Else
                            .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        sql = sql & ",JobTitle=@JobTitle"
                        ' Cc is stored as text like Email, with no check on its content, and is
                        ' cleared when empty.
                        If cust.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", cust.Cc)
                        Else
                            .Parameters.AddWithValue("@Cc", Convert.DBNull)
                        End If
                        sql = sql & ",Cc=@Cc"
                        If cust.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", cust.PreferredDeliveryMethod)
                        Else
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", Convert.DBNull)
                        End If
                        sql = sql & ",PreferredDeliveryMethod=@PreferredDeliveryMethod"
                        ' All fifteen custom fields are always written by the UPDATE. An empty
                        ' value becomes NULL, so a field blanked at the source is blanked here.
                        If cust.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", cust.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField1=@CustomField1"
                        If cust.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", cust.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField2=@CustomField2"
                        If cust.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", cust.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField3=@CustomField3"
                        If cust.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", cust.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField4=@CustomField4"
                        If cust.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", cust.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField5=@CustomField5"

                        If cust.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", cust.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField6=@CustomField6"
                        If cust.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", cust.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField7=@CustomField7"

                        If cust.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", cust.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField8=@CustomField8"
                        If cust.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", cust.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField9=@CustomField9"
                        If cust.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", cust.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField10=@CustomField10"

                        If cust.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", cust.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField11=@CustomField11"
                        If cust.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", cust.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField12=@CustomField12"
                        If cust.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", cust.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField13=@CustomField13"

                        If cust.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", cust.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField14=@CustomField14"
                        If cust.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", cust.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sql = sql & ",CustomField15=@CustomField15"
                        ' UserData is only written when non-empty, so a stored UserData survives
                        ' an update that carries none.
                        If cust.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", cust.UserData)
                            sql = sql & ",UserData=@UserData"
                        End If


                        ' When the flag is on, LSData records how the accounting system last
                        ' touched the row. Equal TimeCreated and TimeModified write "QBAdded", and
                        ' TimeCreated earlier than TimeModified writes "QBUpdated". A TimeCreated
                        ' later than TimeModified writes neither, so the stored LSData stays as it
                        ' was. Example: created 10:00 and modified 10:00 gives QBAdded, while
                        ' created 10:00 and modified 11:30 gives QBUpdated.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' Both timestamps must parse here, because Date.Parse throws on an
                            ' empty or malformed string. Either failure lands in the Catch below,
                            ' which logs the customer and moves on without writing its row. The
                            ' parameter also has to be added after UserData and before ListID to
                            ' keep positional order.
                            If Date.Compare(Date.Parse(cust.TimeCreated), Date.Parse(cust.TimeModified)) = 0 Then
                                ' Both branches use the same @LSData name and the same fragment,
                                ' and at most one of them runs. The statement therefore holds
                                ' either one LSData assignment or none.
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sql = sql & ",LSData=@LSData"
                            Else
                                ' TimeCreated earlier than TimeModified is the only other case
                                ' that writes LSData. Later-than gives no parameter and no SET
                                ' fragment.
                                If Date.Compare(Date.Parse(cust.TimeCreated), Date.Parse(cust.TimeModified)) < 0 Then
                                    .Parameters.AddWithValue("@LSData", "QBUpdated")
                                    sql = sql & ",LSData=@LSData"
                                End If
                            End If
                        End If
                        ' When TimeCreated is empty, the first fragment appended starts with a
                        ' comma, as in "UPDATE customer Set ,TimeModified=@TimeModified,...". This
                        ' Replace turns it into "UPDATE customer Set
                        ' TimeModified=@TimeModified,...". Parameter order is unaffected, because
                        ' no parameter was added for TimeCreated in that case.
                        sql = sql.Replace("UPDATE customer Set ,", "UPDATE customer Set ")
                        ' @ListID is added after every SET parameter because the WHERE placeholder
                        ' comes last in the text. With positional binding it must also be the last
                        ' parameter in the collection.
                        If cust.ListID <> "" Then
                            ' The WHERE key is the same ListID that the existence check counted,
                            ' so the update applies to every row carrying that ListID.
                            .Parameters.AddWithValue("@ListID", cust.ListID)
                            ' The leading space separates WHERE from the last SET fragment, which
                            ' ends without one.
                            sql = sql & " WHERE ListID=@ListID"
                        End If
                        ' The command is built on a fresh OleDbCommand and gets its connection
                        ' only here, after every parameter and fragment is in place. oConnAccess
                        ' has to be open before this method runs.
                        .Connection = oConnAccess
                        ' CommandType.Text makes the provider treat sql as a statement rather than
                        ' as the name of a stored query.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only once sql is final. The parameters were
                        ' added in the same pass that built it, so their order matches the
                        ' placeholders in this text.
                        .CommandText = sql
                    End With
                    ' Any provider error, such as a missing column, a type mismatch or a value too
                    ' long for its field, is thrown here and handled by the per-customer Catch.
                    commandAccess.ExecuteNonQuery()
                    ' The counter moves only after ExecuteNonQuery returns. A customer that throws
                    ' anywhere above is counted in neither gRowsAdded nor gRowsUpdated.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    'INSERT
                    sqlEqualList = ""
                    ' Both lists are cleared for every INSERT because they are shared with the
                    ' child-table passes and with earlier customers.
                    sqlCriteria = ""
                    ' The column list opens with "( " here and is closed with " ) VALUES ( " and "
                    ' )" only after every field has been visited. A column is therefore added or
                    ' removed by editing one If block, keeping its parameter and both list entries
                    ' together.
                    sql = "INSERT INTO customer ( "
                    ' A new command for the INSERT, so no parameter from an earlier customer's
                    ' statement or from the existence query is carried over.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        'customer
                        If cust.ListID <> "" Then
                            ' ListID opens both lists with no comma, and every later column adds
                            ' its own leading comma. It is also the first parameter, matching its
                            ' position in the column list.
                            .Parameters.AddWithValue("@ListID", cust.ListID)
                            sqlEqualList = sqlEqualList & "ListID"
                            sqlCriteria = sqlCriteria & "@ListID"
                        End If
                        If cust.TimeCreated <> "" Then
                            ' As in the UPDATE, the timestamps are read with the current culture.
                            ' An empty one is left out of the INSERT, so the new row gets whatever
                            ' default the table defines for that column.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cust.TimeCreated))
                            sqlEqualList = sqlEqualList & ",TimeCreated"
                            sqlCriteria = sqlCriteria & ",@TimeCreated"
                        End If
                        If cust.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cust.TimeModified))
                            sqlEqualList = sqlEqualList & ",TimeModified"
                            sqlCriteria = sqlCriteria & ",@TimeModified"
                        End If
                        If cust.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", cust.EditSequence)
                            sqlEqualList = sqlEqualList & ",EditSequence"
                            sqlCriteria = sqlCriteria & ",@EditSequence"
                        End If
                        If cust.Name <> "" Then
                            .Parameters.AddWithValue("@Name", cust.Name)
                            sqlEqualList = sqlEqualList & ",Name"
                            sqlCriteria = sqlCriteria & ",@Name"
                        End If
                        If cust.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", cust.FullName)
                            sqlEqualList = sqlEqualList & ",FullName"
                            sqlCriteria = sqlCriteria & ",@FullName"
                        End If

                        ' The same Convert.ToBoolean rule applies as in the UPDATE: only "true" or
                        ' "false", case-insensitive, are accepted.
                        If cust.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(cust.IsActive))
                            sqlEqualList = sqlEqualList & ",IsActive"
                            sqlCriteria = sqlCriteria & ",@IsActive"
                        End If
                        ' In the INSERT, empty reference columns are left out instead of being
                        ' bound to NULL as the UPDATE does. The new row then holds the column's
                        ' table default, which is NULL only when the table defines no other
                        ' default.
                        If cust.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", cust.ClassRef_ListID)
                            sqlEqualList = sqlEqualList & ",ClassRef_ListID"
                            sqlCriteria = sqlCriteria & ",@ClassRef_ListID"
                        End If
                        If cust.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", cust.ClassRef_FullName)
                            sqlEqualList = sqlEqualList & ",ClassRef_FullName"
                            sqlCriteria = sqlCriteria & ",@ClassRef_FullName"
                        End If
                        If cust.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", cust.ParentRef_ListID)
                            sqlEqualList = sqlEqualList & ",ParentRef_ListID"
                            sqlCriteria = sqlCriteria & ",@ParentRef_ListID"
                        End If
                        If cust.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", cust.ParentRef_FullName)
                            sqlEqualList = sqlEqualList & ",ParentRef_FullName"
                            sqlCriteria = sqlCriteria & ",@ParentRef_FullName"
                        End If
                        If cust.Sublevel <> "" Then
                            ' Sublevel uses the same Int32.Parse as the UPDATE. For example, "2"
                            ' gives 2, and an empty Sublevel leaves the column to its default.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(cust.Sublevel))
                            sqlEqualList = sqlEqualList & ",Sublevel"
                            sqlCriteria = sqlCriteria & ",@Sublevel"
                        End If
                        ' From here on, every field except the custom fields is added only when
                        ' non-empty. Example: with the LSData flag off, a new customer with only
                        ' ListID, Name and Phone set inserts those three columns plus the fifteen
                        ' custom fields.
                        If cust.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", cust.CompanyName)
                            sqlEqualList = sqlEqualList & ",CompanyName"
                            sqlCriteria = sqlCriteria & ",@CompanyName"
                        End If
                        If cust.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", cust.Salutation)
                            sqlEqualList = sqlEqualList & ",Salutation"
                            sqlCriteria = sqlCriteria & ",@Salutation"
                        End If
                        If cust.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", cust.FirstName)
                            sqlEqualList = sqlEqualList & ",FirstName"
                            sqlCriteria = sqlCriteria & ",@FirstName"
                        End If
                        If cust.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", cust.MiddleName)
                            sqlEqualList = sqlEqualList & ",MiddleName"
                            sqlCriteria = sqlCriteria & ",@MiddleName"
                        End If
                        If cust.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", cust.LastName)
                            sqlEqualList = sqlEqualList & ",LastName"
                            sqlCriteria = sqlCriteria & ",@LastName"
                        End If
                        If cust.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", cust.Suffix)
                            sqlEqualList = sqlEqualList & ",Suffix"
                            sqlCriteria = sqlCriteria & ",@Suffix"
                        End If
                        If cust.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", cust.PrintAs)
                            sqlEqualList = sqlEqualList & ",PrintAs"
                            sqlCriteria = sqlCriteria & ",@PrintAs"
                        End If
                        ' The bill-address columns are each included only when they hold a value,
                        ' so a partial address inserts just the lines that are present.
                        If cust.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", cust.BillAddress_Addr1)
                            sqlEqualList = sqlEqualList & ",BillAddress_Addr1"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Addr1"
                        End If
                        If cust.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", cust.BillAddress_Addr2)
                            sqlEqualList = sqlEqualList & ",BillAddress_Addr2"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Addr2"
                        End If
                        If cust.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", cust.BillAddress_Addr3)
                            sqlEqualList = sqlEqualList & ",BillAddress_Addr3"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Addr3"
                        End If
                        If cust.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", cust.BillAddress_Addr4)
                            sqlEqualList = sqlEqualList & ",BillAddress_Addr4"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Addr4"
                        End If
                        If cust.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", cust.BillAddress_Addr5)
                            sqlEqualList = sqlEqualList & ",BillAddress_Addr5"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Addr5"
                        End If
                        If cust.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", cust.BillAddress_City)
                            sqlEqualList = sqlEqualList & ",BillAddress_City"
                            sqlCriteria = sqlCriteria & ",@BillAddress_City"
                        End If
                        If cust.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", cust.BillAddress_State)
                            sqlEqualList = sqlEqualList & ",BillAddress_State"
                            sqlCriteria = sqlCriteria & ",@BillAddress_State"
                        End If
                        If cust.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", cust.BillAddress_PostalCode)
                            sqlEqualList = sqlEqualList & ",BillAddress_PostalCode"
                            sqlCriteria = sqlCriteria & ",@BillAddress_PostalCode"
                        End If
                        If cust.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", cust.BillAddress_Country)
                            sqlEqualList = sqlEqualList & ",BillAddress_Country"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Country"
                        End If
                        If cust.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", cust.BillAddress_Note)
                            sqlEqualList = sqlEqualList & ",BillAddress_Note"
                            sqlCriteria = sqlCriteria & ",@BillAddress_Note"
                        End If
                        ' These are the customer row's own ship-address columns. Ship-to child
                        ' rows are inserted later, into shiptoaddressret.
                        If cust.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", cust.ShipAddress_Addr1)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Addr1"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Addr1"
                        End If
                        If cust.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", cust.ShipAddress_Addr2)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Addr2"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Addr2"
                        End If
                        If cust.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", cust.ShipAddress_Addr3)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Addr3"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Addr3"
                        End If
                        If cust.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", cust.ShipAddress_Addr4)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Addr4"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Addr4"
                        End If
                        If cust.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", cust.ShipAddress_Addr5)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Addr5"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Addr5"
                        End If
                        If cust.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", cust.ShipAddress_City)
                            sqlEqualList = sqlEqualList & ",ShipAddress_City"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_City"
                        End If
                        If cust.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", cust.ShipAddress_State)
                            sqlEqualList = sqlEqualList & ",ShipAddress_State"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_State"
                        End If
                        If cust.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", cust.ShipAddress_PostalCode)
                            sqlEqualList = sqlEqualList & ",ShipAddress_PostalCode"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_PostalCode"
                        End If
                        If cust.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", cust.ShipAddress_Country)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Country"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Country"
                        End If
                        If cust.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", cust.ShipAddress_Note)
                            sqlEqualList = sqlEqualList & ",ShipAddress_Note"
                            sqlCriteria = sqlCriteria & ",@ShipAddress_Note"
                        End If
                        ' Phone through Email are inserted as plain text. Nothing is validated
                        ' before the database receives them.
                        If cust.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", cust.Phone)
                            sqlEqualList = sqlEqualList & ",Phone"
                            sqlCriteria = sqlCriteria & ",@Phone"
                        End If
                        If cust.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", cust.Mobile)
                            sqlEqualList = sqlEqualList & ",Mobile"
                            sqlCriteria = sqlCriteria & ",@Mobile"
                        End If
                        If cust.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", cust.Pager)
                            sqlEqualList = sqlEqualList & ",Pager"
                            sqlCriteria = sqlCriteria & ",@Pager"
                        End If
                        ' For strings, > "" holds for any non-empty value, so this test selects
                        ' the same cases as the <> "" tests around it.
                        If cust.AltPhone > "" Then
                            .Parameters.AddWithValue("@AltPhone", cust.AltPhone)
                            sqlEqualList = sqlEqualList & ",AltPhone"
                            sqlCriteria = sqlCriteria & ",@AltPhone"
                        End If
                        If cust.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", cust.Fax)
                            sqlEqualList = sqlEqualList & ",Fax"
                            sqlCriteria = sqlCriteria & ",@Fax"
                        End If
                        If cust.Email <> "" Then
                            .Parameters.AddWithValue("@Email", cust.Email)
                            sqlEqualList = sqlEqualList & ",Email"
                            sqlCriteria = sqlCriteria & ",@Email"
                        End If
                        If cust.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", cust.Contact)
                            sqlEqualList = sqlEqualList & ",Contact"
                            sqlCriteria = sqlCriteria & ",@Contact"
                        End If
                        If cust.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", cust.AltContact)
                            sqlEqualList = sqlEqualList & ",AltContact"
                            sqlCriteria = sqlCriteria & ",@AltContact"
                        End If
                        ' CustomerTypeRef_ListID and CustomerTypeRef_FullName are included
                        ' separately, so a new row can hold either half without the other.
                        If cust.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", cust.CustomerTypeRef_ListID)
                            sqlEqualList = sqlEqualList & ",CustomerTypeRef_ListID"
                            sqlCriteria = sqlCriteria & ",@CustomerTypeRef_ListID"
                        End If
                        If cust.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", cust.CustomerTypeRef_FullName)
                            sqlEqualList = sqlEqualList & ",CustomerTypeRef_FullName"
                            sqlCriteria = sqlCriteria & ",@CustomerTypeRef_FullName"
                        End If
                        If cust.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", cust.TermsRef_ListID)
                            sqlEqualList = sqlEqualList & ",TermsRef_ListID"
                            sqlCriteria = sqlCriteria & ",@TermsRef_ListID"
                        End If
                        If cust.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", cust.TermsRef_FullName)
                            sqlEqualList = sqlEqualList & ",TermsRef_FullName"
                            sqlCriteria = sqlCriteria & ",@TermsRef_FullName"
                        End If
                        If cust.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", cust.SalesRepRef_ListID)
                            sqlEqualList = sqlEqualList & ",SalesRepRef_ListID"
                            sqlCriteria = sqlCriteria & ",@SalesRepRef_ListID"
                        End If
                        If cust.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", cust.SalesRepRef_FullName)
                            sqlEqualList = sqlEqualList & ",SalesRepRef_FullName"
                            sqlCriteria = sqlCriteria & ",@SalesRepRef_FullName"
                        End If
                        If cust.Balance <> "" Then
                            ' Balance is parsed with the invariant culture. An empty Balance is
                            ' left out, so the new row gets the column default rather than the
                            ' explicit NULL that the UPDATE path writes.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(cust.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            sqlEqualList = sqlEqualList & ",Balance"
                            sqlCriteria = sqlCriteria & ",@Balance"
                        End If
                        If cust.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is read with the current culture. An unreadable date
                            ' throws before ExecuteNonQuery, so no row is inserted for this
                            ' customer.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(cust.OpenBalanceDate))
                            sqlEqualList = sqlEqualList & ",OpenBalanceDate"
                            sqlCriteria = sqlCriteria & ",@OpenBalanceDate"
                        End If
                        If cust.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(cust.TotalBalance, System.Globalization.CultureInfo.InvariantCulture))
                            sqlEqualList = sqlEqualList & ",TotalBalance"
                            sqlCriteria = sqlCriteria & ",@TotalBalance"
                        End If
                        If cust.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", cust.SalesTaxCodeRef_ListID)
                            sqlEqualList = sqlEqualList & ",SalesTaxCodeRef_ListID"
                            sqlCriteria = sqlCriteria & ",@SalesTaxCodeRef_ListID"
                        End If
                        If cust.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", cust.SalesTaxCodeRef_FullName)
                            sqlEqualList = sqlEqualList & ",SalesTaxCodeRef_FullName"
                            sqlCriteria = sqlCriteria & ",@SalesTaxCodeRef_FullName"
                        End If
                        If cust.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", cust.ItemSalesTaxRef_ListID)
                            sqlEqualList = sqlEqualList & ",ItemSalesTaxRef_ListID"
                            sqlCriteria = sqlCriteria & ",@ItemSalesTaxRef_ListID"
                        End If
                        If cust.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", cust.ItemSalesTaxRef_FullName)
                            sqlEqualList = sqlEqualList & ",ItemSalesTaxRef_FullName"
                            sqlCriteria = sqlCriteria & ",@ItemSalesTaxRef_FullName"
                        End If
                        If cust.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", cust.SalesTaxCountry)
                            sqlEqualList = sqlEqualList & ",SalesTaxCountry"
                            sqlCriteria = sqlCriteria & ",@SalesTaxCountry"
                        End If

                        ' ResaleNumber and AccountNumber are inserted as strings, with no numeric
                        ' conversion, so leading zeros are kept.
                        If cust.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", cust.ResaleNumber)
                            sqlEqualList = sqlEqualList & ",ResaleNumber"
                            sqlCriteria = sqlCriteria & ",@ResaleNumber"
                        End If
                        If cust.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", cust.AccountNumber)
                            sqlEqualList = sqlEqualList & ",AccountNumber"
                            sqlCriteria = sqlCriteria & ",@AccountNumber"
                        End If
                        ' Convert.ToDecimal uses the invariant culture here as well. Text it
                        ' cannot parse throws and the customer is not inserted.
                        If cust.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(cust.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            sqlEqualList = sqlEqualList & ",CreditLimit"
                            sqlCriteria = sqlCriteria & ",@CreditLimit"
                        End If
                        ' The PFDPaymentMethodRef pair is included half by half, like every other
                        ' reference in the INSERT.
                        If cust.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", cust.PFDPaymentMethodRef_ListID)
                            sqlEqualList = sqlEqualList & ",PFDPaymentMethodRef_ListID"
                            sqlCriteria = sqlCriteria & ",@PFDPaymentMethodRef_ListID"
                        End If
                        If cust.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", cust.PFDPaymentMethodRef_FullName)
                            sqlEqualList = sqlEqualList & ",PFDPaymentMethodRef_FullName"
                            sqlCriteria = sqlCriteria & ",@PFDPaymentMethodRef_FullName"
                        End If
                        ' In the INSERT, CreditCardNumber is left out when empty. In the UPDATE it
                        ' is the one card field that is cleared to NULL instead.
                        If cust.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", cust.CreditCardNumber)
                            sqlEqualList = sqlEqualList & ",CreditCardNumber"
                            sqlCriteria = sqlCriteria & ",@CreditCardNumber"
                        End If
                        ' Int32.Parse fails on non-numeric or out-of-range text, and the whole
                        ' INSERT for this customer is then abandoned.
                        If cust.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(cust.ExpirationMonth))
                            sqlEqualList = sqlEqualList & ",ExpirationMonth"
                            sqlCriteria = sqlCriteria & ",@ExpirationMonth"
                        End If
                        If cust.ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(cust.ExpirationYear))
                            sqlEqualList = sqlEqualList & ",ExpirationYear"
                            sqlCriteria = sqlCriteria & ",@ExpirationYear"
                        End If
                        If cust.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", cust.NameOnCard)
                            sqlEqualList = sqlEqualList & ",NameOnCard"
                            sqlCriteria = sqlCriteria & ",@NameOnCard"
                        End If
                        If cust.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", cust.CreditCardAddress)
                            sqlEqualList = sqlEqualList & ",CreditCardAddress"
                            sqlCriteria = sqlCriteria & ",@CreditCardAddress"
                        End If
                        If cust.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", cust.CreditCardPostalCode)
                            sqlEqualList = sqlEqualList & ",CreditCardPostalCode"
                            sqlCriteria = sqlCriteria & ",@CreditCardPostalCode"
                        End If
                        ' JobStatus is left out of the INSERT when empty, whereas the UPDATE
                        ' writes NULL for it.
                        If cust.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", cust.JobStatus)
                            sqlEqualList = sqlEqualList & ",JobStatus"
                            sqlCriteria = sqlCriteria & ",@JobStatus"
                        End If
                        ' The job dates are read with the current culture. Any unreadable one
                        ' stops the INSERT for this customer.
                        If cust.JobStartDate <> "" Then
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(cust.JobStartDate))
                            sqlEqualList = sqlEqualList & ",JobStartDate"
                            sqlCriteria = sqlCriteria & ",@JobStartDate"
                        End If
                        If cust.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(cust.JobProjectedEndDate))
                            sqlEqualList = sqlEqualList & ",JobProjectedEndDate"
                            sqlCriteria = sqlCriteria & ",@JobProjectedEndDate"
                        End If
                        If cust.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(cust.JobEndDate))
                            sqlEqualList = sqlEqualList & ",JobEndDate"
                            sqlCriteria = sqlCriteria & ",@JobEndDate"
                        End If
                        If cust.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", cust.JobDesc)
                            sqlEqualList = sqlEqualList & ",JobDesc"
                            sqlCriteria = sqlCriteria & ",@JobDesc"
                        End If
                        If cust.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", cust.JobTypeRef_ListID)
                            sqlEqualList = sqlEqualList & ",JobTypeRef_ListID"
                            sqlCriteria = sqlCriteria & ",@JobTypeRef_ListID"
                        End If
                        If cust.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", cust.JobTypeRef_FullName)
                            sqlEqualList = sqlEqualList & ",JobTypeRef_FullName"
                            sqlCriteria = sqlCriteria & ",@JobTypeRef_FullName"
                        End If
                        ' This is the customer-level Notes column only. The separate note items
                        ' are written to additionalnotesret in the last pass.
                        If cust.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", cust.Notes)
                            sqlEqualList = sqlEqualList & ",Notes"
                            sqlCriteria = sqlCriteria & ",@Notes"
                        End If
                        If cust.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", cust.PriceLevelRef_ListID)
                            sqlEqualList = sqlEqualList & ",PriceLevelRef_ListID"
                            sqlCriteria = sqlCriteria & ",@PriceLevelRef_ListID"
                        End If
                        If cust.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", cust.PriceLevelRef_FullName)
                            sqlEqualList = sqlEqualList & ",PriceLevelRef_FullName"
                            sqlCriteria = sqlCriteria & ",@PriceLevelRef_FullName"
                        End If
                        ' ExternalGUID is inserted only when the source supplies one. Otherwise
                        ' the new row takes the table default.
                        If cust.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", cust.ExternalGUID)
                            sqlEqualList = sqlEqualList & ",ExternalGUID"
                            sqlCriteria = sqlCriteria & ",@ExternalGUID"
                        End If
                        If cust.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", cust.TaxRegistrationNumber)
                            sqlEqualList = sqlEqualList & ",TaxRegistrationNumber"
                            sqlCriteria = sqlCriteria & ",@TaxRegistrationNumber"
                        End If
                        ' The CurrencyRef pair is included half by half, the same as the other
                        ' references.
                        If cust.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", cust.CurrencyRef_ListID)
                            sqlEqualList = sqlEqualList & ",CurrencyRef_ListID"
                            sqlCriteria = sqlCriteria & ",@CurrencyRef_ListID"
                        End If
                        If cust.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", cust.CurrencyRef_FullName)
                            sqlEqualList = sqlEqualList & ",CurrencyRef_FullName"
                            sqlCriteria = sqlCriteria & ",@CurrencyRef_FullName"
                        End If
                        If cust.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", cust.DeliveryMethod)
                            sqlEqualList = sqlEqualList & ",DeliveryMethod"
                            sqlCriteria = sqlCriteria & ",@DeliveryMethod"
                        End If
                        If cust.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", cust.JobTitle)
                            sqlEqualList = sqlEqualList & ",JobTitle"
                            sqlCriteria = sqlCriteria & ",@JobTitle"
                        End If
                        ' Cc, like the other text fields, is inserted exactly as given.
                        If cust.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", cust.Cc)
                            sqlEqualList = sqlEqualList & ",Cc"
                            sqlCriteria = sqlCriteria & ",@Cc"
                        End If
                        If cust.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", cust.PreferredDeliveryMethod)
                            sqlEqualList = sqlEqualList & ",PreferredDeliveryMethod"
                            sqlCriteria = sqlCriteria & ",@PreferredDeliveryMethod"
                        End If

                        ' Unlike every field above, the fifteen custom fields are always part of
                        ' the INSERT. An empty value is written as NULL rather than left out, so a
                        ' new row always has all fifteen columns set explicitly.
                        If cust.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", cust.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column name and placeholder are appended outside the If, so each
                        ' custom field adds exactly one entry to each list whichever branch ran.
                        sqlEqualList = sqlEqualList & ",CustomField1"
                        sqlCriteria = sqlCriteria & ",@CustomField1"

                        If cust.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", cust.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField2"
                        sqlCriteria = sqlCriteria & ",@CustomField2"
                        If cust.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", cust.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField3"
                        sqlCriteria = sqlCriteria & ",@CustomField3"
                        If cust.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", cust.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField4"
                        sqlCriteria = sqlCriteria & ",@CustomField4"
                        If cust.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", cust.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField5"
                        sqlCriteria = sqlCriteria & ",@CustomField5"
                        If cust.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", cust.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField6"
                        sqlCriteria = sqlCriteria & ",@CustomField6"
                        If cust.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", cust.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField7"
                        sqlCriteria = sqlCriteria & ",@CustomField7"
                        If cust.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", cust.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField8"
                        sqlCriteria = sqlCriteria & ",@CustomField8"
                        If cust.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", cust.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField9"
                        sqlCriteria = sqlCriteria & ",@CustomField9"
                        If cust.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", cust.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField10"
                        sqlCriteria = sqlCriteria & ",@CustomField10"

                        If cust.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", cust.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField11"
                        sqlCriteria = sqlCriteria & ",@CustomField11"
                        If cust.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", cust.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField12"
                        sqlCriteria = sqlCriteria & ",@CustomField12"
                        If cust.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", cust.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField13"
                        sqlCriteria = sqlCriteria & ",@CustomField13"

                        If cust.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", cust.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField14"
                        sqlCriteria = sqlCriteria & ",@CustomField14"
                        If cust.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", cust.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlEqualList = sqlEqualList & ",CustomField15"
                        sqlCriteria = sqlCriteria & ",@CustomField15"
                        ' UserData is left out of the INSERT when empty, which matches the UPDATE,
                        ' where an empty UserData never overwrites the stored value.
                        If cust.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", cust.UserData)
                            sqlEqualList = sqlEqualList & ",UserData"
                            sqlCriteria = sqlCriteria & ",@UserData"
                        End If

                        ' The same LSData rule as in the UPDATE: equal timestamps give "QBAdded",
                        ' and created-before-modified gives "QBUpdated". Both values must parse or
                        ' the insert is abandoned.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' Date.Compare reports equality only when both values parse to the
                            ' same instant, down to the tick. Example: created 10:00:00 and
                            ' modified 10:00:01 gives QBUpdated, not QBAdded.
                            If Date.Compare(Date.Parse(cust.TimeCreated), Date.Parse(cust.TimeModified)) = 0 Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sqlEqualList = sqlEqualList & ",LSData"
                                sqlCriteria = sqlCriteria & ",@LSData"
                            Else
                                ' TimeCreated and TimeModified are parsed a second time here. When
                                ' created is later than modified, neither branch adds LSData, and
                                ' the column is left out of the new row.
                                If Date.Compare(Date.Parse(cust.TimeCreated), Date.Parse(cust.TimeModified)) < 0 Then
                                    .Parameters.AddWithValue("@LSData", "QBUpdated")
                                    sqlEqualList = sqlEqualList & ",LSData"
                                    sqlCriteria = sqlCriteria & ",@LSData"
                                End If
                            End If
                        End If

                        ' Both lists are joined in the same order, so column n lines up with
                        ' placeholder n and with parameter n. Example: a customer with only ListID
                        ' and Name set gives "INSERT INTO customer (
                        ' ListID,Name,CustomField1,...,CustomField15 ) VALUES (
                        ' @ListID,@Name,@CustomField1,...,@CustomField15 )". The custom fields are
                        ' always present.
                        sql = sql & sqlEqualList & " ) VALUES ( " & sqlCriteria & " )"
                        ' The connection is attached only after the statement is complete.
                        ' oConnAccess has to be open already, because this method never opens it.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' The customer is only counted as added once this returns. A rejected insert
                    ' leaves gRowsAdded unchanged.
                    commandAccess.ExecuteNonQuery()
                    gRowsAdded = gRowsAdded + 1
                End If

                ' Reports the rows written so far against gtotalRecord. Example: 3 added plus 2
                ' updated reports 5. Customers that failed are not counted, so the reported figure
                ' can stay below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals only grow after the customer's own row was written. They are the
                ' denominators for child-row progress below. Example: two customers with 2 and 3
                ' ship-to addresses give a total of 5.
                shipToAddressCount = shipToAddressCount + cust.shipToAddressRetList.Count
                additionalContactRefCount = additionalContactRefCount + cust.additionalContactList.Count
                contactsRetCount = contactsRetCount + cust.contactsRetList.Count
                additionalNotesRetCount = additionalNotesRetCount + cust.additionalNotesRetList.Count


            Catch ex As Exception
                ' The log entry carries the statement text with its @placeholders but not the
                ' parameter values, plus the ListID to find the customer.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & cust.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                ' The error is also recorded against the table, then the loop moves on to the next
                ' customer.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        ' All parent rows are written before any child rows. Each child table then gets its own
        ' full pass over the list. The child passes include customers whose parent write failed
        ' above, so their child rows are still rewritten.
        If gSupportSubTablesPopulate = True Then

            ' Ship-to pass. A customer with no ship-to address only has its stored rows deleted.
            For Each cust In _customerList
                'ShipToAddressRet
                If cust.shipToAddressRetList.Count > 0 Then

                    ' The Try covers the cancel check, the delete and every insert for this one
                    ' customer, so a failure ends only this customer's ship-to batch and the pass
                    ' moves on.
                    Try
                        ' Cancellation is checked before the delete, so a cancel never removes a
                        ' customer's old child rows without writing new ones. Returning here also
                        ' skips every later child pass.
                        If gCancel = True Then
                            ' A batch that completed has already sent its ChildTableEvent("")
                            ' marker. Nothing further is raised on the way out apart from
                            ' CancelEvent.
                            RaiseEvent CancelEvent()
                            ' Return skips the remaining customers in this pass and all later
                            ' passes. Customers before this one already have their ship-to rows
                            ' rewritten.
                            Return
                        End If

                        ' Child rows are replaced, not merged. Every row for this customer's
                        ' ListID is deleted, then the current list is inserted. A customer whose
                        ' list is empty never reaches this point; its rows are deleted in the Else
                        ' branch below.
                        DeleteChildRecordFromDB("shiptoaddressret", cust.ListID)

                        ' The table name is raised for each customer with ship-to rows. If the
                        ' batch throws, the Catch raises no ChildTableEvent(""), so listeners get
                        ' no end marker for that batch.
                        RaiseEvent ChildTableEvent("ShipToAddress")
                        ' The status text is raised once per customer that has ship-to rows, not
                        ' once per pass.
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")
                        ' This counter restarts for each customer, while the denominator in the
                        ' event below comes from the running total.
                        Dim shipToAddressCounter As Long = 0
                        ' Rows are inserted in list order. The SeqNum written comes from each
                        ' item, not from the loop counter, so the counter only drives progress.
                        For Each shipTo In cust.shipToAddressRetList
                            ' Worked trace: with customers holding 2 and 3 ship-to items, the
                            ' running total is 5, and the events are (1, 5), (2, 5) for the first
                            ' customer, then (1, 5), (2, 5), (3, 5) for the second.
                            shipToAddressCounter = shipToAddressCounter + 1
                            ' Progress is raised before the row is inserted, so a failing row has
                            ' already been reported.
                            RaiseEvent ChildRecordEvent(shipToAddressCounter, shipToAddressCount)
                            ' Both lists are reset for each row, so each ship-to INSERT names only
                            ' the columns that this item has values for.
                            sqlEqualList = "" : sqlCriteria = ""
                            ' A new command per row keeps parameters from one address out of the
                            ' next.
                            sql = "INSERT INTO shiptoaddressret ( " : commandAccess = New OleDbCommand
                            With commandAccess
                                'shipToAddress
                                If shipTo.Name <> "" Then
                                    ' Name opens the column list with no comma, and every later
                                    ' column adds its own.
                                    .Parameters.AddWithValue("@Name", shipTo.Name)
                                    sqlEqualList = sqlEqualList & "Name"
                                    sqlCriteria = sqlCriteria & "@Name"
                                End If
                                If shipTo.Addr1 <> "" Then
                                    ' Each address line is included only when non-empty. There is
                                    ' no NULL branch, because every row is new and absent columns
                                    ' take the table default.
                                    .Parameters.AddWithValue("@Addr1", shipTo.Addr1)
                                    sqlEqualList = sqlEqualList & ",Addr1"
                                    sqlCriteria = sqlCriteria & ",@Addr1"
                                End If
                                If shipTo.Addr2 <> "" Then
                                    .Parameters.AddWithValue("@Addr2", shipTo.Addr2)
                                    sqlEqualList = sqlEqualList & ",Addr2"
                                    sqlCriteria = sqlCriteria & ",@Addr2"
                                End If
                                If shipTo.Addr3 <> "" Then
                                    .Parameters.AddWithValue("@Addr3", shipTo.Addr3)
                                    sqlEqualList = sqlEqualList & ",Addr3"
                                    sqlCriteria = sqlCriteria & ",@Addr3"
                                End If
                                If shipTo.Addr4 <> "" Then
                                    .Parameters.AddWithValue("@Addr4", shipTo.Addr4)
                                    sqlEqualList = sqlEqualList & ",Addr4"
                                    sqlCriteria = sqlCriteria & ",@Addr4"
                                End If
                                If shipTo.Addr5 <> "" Then
                                    .Parameters.AddWithValue("@Addr5", shipTo.Addr5)
                                    sqlEqualList = sqlEqualList & ",Addr5"
                                    sqlCriteria = sqlCriteria & ",@Addr5"
                                End If
                                If shipTo.City <> "" Then
                                    ' City, State, PostalCode and Country are plain text and are
                                    ' included only when present.
                                    .Parameters.AddWithValue("@City", shipTo.City)
                                    sqlEqualList = sqlEqualList & ",City"
                                    sqlCriteria = sqlCriteria & ",@City"
                                End If
                                If shipTo.State <> "" Then
                                    .Parameters.AddWithValue("@State", shipTo.State)
                                    sqlEqualList = sqlEqualList & ",State"
                                    sqlCriteria = sqlCriteria & ",@State"
                                End If
                                If shipTo.PostalCode <> "" Then
                                    .Parameters.AddWithValue("@PostalCode", shipTo.PostalCode)
                                    sqlEqualList = sqlEqualList & ",PostalCode"
                                    sqlCriteria = sqlCriteria & ",@PostalCode"
                                End If
                                If shipTo.Country <> "" Then
                                    .Parameters.AddWithValue("@Country", shipTo.Country)
                                    sqlEqualList = sqlEqualList & ",Country"
                                    sqlCriteria = sqlCriteria & ",@Country"
                                End If
                                If shipTo.Notes <> "" Then
                                    ' This is the ship-to item's own note, stored on its
                                    ' shiptoaddressret row and unrelated to the customer's Notes
                                    ' column.
                                    .Parameters.AddWithValue("@Notes", shipTo.Notes)
                                    sqlEqualList = sqlEqualList & ",Notes"
                                    sqlCriteria = sqlCriteria & ",@Notes"
                                End If
                                If shipTo.DefaultShipTo <> "" Then
                                    ' Convert.ToBoolean accepts only "true" or "false",
                                    ' case-insensitive. Other text throws and ends this customer's
                                    ' ship-to batch after the delete.
                                    .Parameters.AddWithValue("@DefaultShipTo", Convert.ToBoolean(shipTo.DefaultShipTo))
                                    sqlEqualList = sqlEqualList & ",DefaultShipTo"
                                    sqlCriteria = sqlCriteria & ",@DefaultShipTo"
                                End If
                                ' PARENT_IDKEY comes from the child object itself, not from
                                ' cust.ListID. The delete above, by contrast, is keyed by
                                ' cust.ListID.
                                If shipTo.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", shipTo.PARENT_IDKEY)
                                    sqlEqualList = sqlEqualList & ",PARENT_IDKEY"
                                    sqlCriteria = sqlCriteria & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is left out. Any other value, including 0, is written as its
                                ' decimal text, e.g. 3 becomes "3".
                                If shipTo.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", shipTo.SeqNum.ToString)
                                    sqlEqualList = sqlEqualList & ",SeqNum"
                                    sqlCriteria = sqlCriteria & ",@SeqNum"
                                End If

                                ' Columns and placeholders are joined in the same order the
                                ' parameters were added, e.g. "INSERT INTO shiptoaddressret (
                                ' Name,Addr1,City,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @Name,@Addr1,@City,@PARENT_IDKEY,@SeqNum )".
                                sql = sql & sqlEqualList & " ) VALUES ( " & sqlCriteria & " )"
                                ' As in the parent INSERT, the connection, type and text are set
                                ' after the parameters, once the statement is final.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' A failure here stops the rest of this customer's ship-to rows. The
                            ' rows already inserted stay, and the old ones are gone.
                            commandAccess.ExecuteNonQuery()
                        Next
                        ' An empty name tells listeners the child-table batch for this customer is
                        ' finished.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Nothing here runs inside a transaction. If an insert fails partway, the
                        ' old rows are already deleted and only the rows before the failure exist.
                        ' The error is logged with the last SQL built, and the loop continues with
                        ' the next customer.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & cust.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' This delete runs for every customer with no ship-to items, including
                    ' customers whose own row failed above. It sits outside the Try, so anything
                    ' it throws is not caught by this pass's Catch. It also runs without checking
                    ' gCancel.
                    DeleteChildRecordFromDB("shiptoaddressret", cust.ListID)
                End If
            Next

            ' Additional-contact pass for customers. Contacts' own additional contacts go to the
            ' same table in the contacts pass further down.
            For Each cust In _customerList
                'additionalContactRefList
                If cust.additionalContactList.Count > 0 Then
                    ' The Try holds one customer's whole additional-contact batch. A failure ends
                    ' that batch, and the pass continues with the next customer.
                    Try
                        ' Checked before the delete, so a cancel does not leave this customer with
                        ' its old rows removed and no new ones written.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        'Delete AdditionalContactRef
                        DeleteChildRecordFromDB("additionalcontactret", cust.ListID)

                        ' The delete comes before these events, so a customer's old
                        ' additional-contact rows are gone before any progress for it is reported.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        ' The status text is raised once per customer that has additional
                        ' contacts, after the table name.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' This counter is restarted for each customer. With two customers holding
                        ' 1 and 2 additional contacts, the events are (1, 3), then (1, 3) and (2,
                        ' 3).
                        Dim additionalContactRefCounter As Long = 0
                        ' Items are inserted in list order, and each one becomes its own
                        ' additionalcontactret row.
                        For Each additionalContactRef In cust.additionalContactList
                            additionalContactRefCounter = additionalContactRefCounter + 1
                            ' The counter restarts for each customer, while the denominator comes
                            ' from the running total built in the first loop.
                            RaiseEvent ChildRecordEvent(additionalContactRefCounter, additionalContactRefCount)
                            ' Reset per item, so the column list reflects only this contact
                            ' entry's non-empty fields.
                            sqlEqualList = "" : sqlCriteria = ""
                            sql = "INSERT INTO additionalcontactret ( " : commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                'additionalContactRef
                                If additionalContactRef.ContactName <> "" Then
                                    ' ContactName opens the column list with no comma, and the
                                    ' later columns each bring their own.
                                    .Parameters.AddWithValue("@ContactName", additionalContactRef.ContactName)
                                    sqlEqualList = sqlEqualList & "ContactName"
                                    sqlCriteria = sqlCriteria & "@ContactName"
                                End If
                                If additionalContactRef.ContactValue <> "" Then
                                    ' ContactValue is bound as text exactly as given. An item with
                                    ' a ContactName but no ContactValue gets a row without that
                                    ' column.
                                    .Parameters.AddWithValue("@ContactValue", additionalContactRef.ContactValue)
                                    sqlEqualList = sqlEqualList & ",ContactValue"
                                    sqlCriteria = sqlCriteria & ",@ContactValue"
                                End If
                                If additionalContactRef.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the item. These customer-level
                                    ' rows share additionalcontactret with the contact-level rows
                                    ' that the contacts pass writes and deletes by a contact's
                                    ' ListID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", additionalContactRef.PARENT_IDKEY)
                                    sqlEqualList = sqlEqualList & ",PARENT_IDKEY"
                                    sqlCriteria = sqlCriteria & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number. Any other value is sent as
                                ' text, e.g. 0 becomes "0".
                                If additionalContactRef.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", additionalContactRef.SeqNum.ToString)
                                    sqlEqualList = sqlEqualList & ",SeqNum"
                                    sqlCriteria = sqlCriteria & ",@SeqNum"
                                End If

                                ' Example with every field present: "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum )".
                                sql = sql & sqlEqualList & " ) VALUES ( " & sqlCriteria & " )"
                                ' Connection and type are set together, once the statement text is
                                ' final.
                                .Connection = oConnAccess : .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' A failure stops the rest of this customer's additional contacts, and
                            ' the rows already inserted stay.
                            commandAccess.ExecuteNonQuery()
                        Next
                        ' Raised only after this customer's last item has been inserted. A failing
                        ' batch never reaches this line.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log entry names the customer's ListID even when the failing row
                        ' belongs to a child item, together with the last statement built.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & cust.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        ' NewError is called with an empty key, so the customer's ListID appears
                        ' only in the log entry written just before it.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' Customers without additional contacts lose any stored customer-level rows
                    ' here. This delete is outside the Try and runs without checking gCancel.
                    DeleteChildRecordFromDB("additionalcontactret", cust.ListID)
                End If
            Next

            '******** ContactsRet
            For Each cust In _customerList
                ' Contacts pass. Each contact row is rewritten, and then that contact's own
                ' additional-contact rows are rewritten.
                If cust.contactsRetList.Count > 0 Then
                    ' One Try per customer covers all of its contacts, their nested deletes and
                    ' their nested additional contacts.
                    Try
                        ' Cancellation is checked once per customer, not per contact. Once the
                        ' delete below has run, all of this customer's contacts are attempted
                        ' unless one of them throws.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If

                        'delete all and it will rebuild every time
                        DeleteChildRecordFromDB("contactsret", cust.ListID)
                        ' Listeners get the child-table name first, then the status text.
                        RaiseEvent ChildTableEvent("ContactsRet") : RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        ' contactsRetCounter restarts for each customer, while its denominator is
                        ' the contact total built in the first loop.
                        Dim contactsRetCounter As Long = 0
                        ' Each contact is handled in two steps: its contactsret row is inserted,
                        ' then its own additional contacts are deleted and inserted again.
                        For Each contactItem In cust.contactsRetList
                            contactsRetCounter = contactsRetCounter + 1
                            ' Only contact rows raise progress. The nested additional-contact
                            ' inserts below run without any event.
                            RaiseEvent ChildRecordEvent(contactsRetCounter, contactsRetCount)
                            ' Reset before each contact row. The nested loop resets them again for
                            ' each of its own rows.
                            sqlEqualList = "" : sqlCriteria = ""
                            ' sql and the two lists are reused by the nested loop below. After an
                            ' inner insert, the contact statement text is no longer available for
                            ' the error log.
                            sql = "INSERT INTO contactsret ( " : commandAccess = New OleDbCommand

                            With commandAccess
                                'ContactsRet
                                If contactItem.ListID <> "" Then
                                    ' ListID opens the column list with no comma, and every later
                                    ' column adds its own.
                                    .Parameters.AddWithValue("@ListID", contactItem.ListID)
                                    sqlEqualList = sqlEqualList & "ListID"
                                    sqlCriteria = sqlCriteria & "@ListID"
                                End If
                                If contactItem.TimeCreated <> "" Then
                                    ' Convert.ToDateTime uses the current culture. Unparseable
                                    ' text throws and ends the contacts batch for this customer,
                                    ' with earlier contacts already written.
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(contactItem.TimeCreated))
                                    sqlEqualList = sqlEqualList & ",TimeCreated"
                                    sqlCriteria = sqlCriteria & ",@TimeCreated"
                                End If
                                If contactItem.TimeModified <> "" Then
                                    ' TimeModified is read with the current culture, like
                                    ' TimeCreated, and is left out when empty.
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(contactItem.TimeModified))
                                    sqlEqualList = sqlEqualList & ",TimeModified"
                                    sqlCriteria = sqlCriteria & ",@TimeModified"
                                End If
                                If contactItem.EditSequence <> "" Then
                                    ' EditSequence is stored as the raw string, with no
                                    ' conversion.
                                    .Parameters.AddWithValue("@EditSequence", contactItem.EditSequence)
                                    sqlEqualList = sqlEqualList & ",EditSequence"
                                    sqlCriteria = sqlCriteria & ",@EditSequence"
                                End If
                                If contactItem.Contact <> "" Then
                                    ' Contact, Salutation, FirstName, MiddleName and LastName are
                                    ' each optional and are included only when non-empty.
                                    .Parameters.AddWithValue("@Contact", contactItem.Contact)
                                    sqlEqualList = sqlEqualList & ",Contact"
                                    sqlCriteria = sqlCriteria & ",@Contact"
                                End If
                                If contactItem.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", contactItem.Salutation)
                                    sqlEqualList = sqlEqualList & ",Salutation"
                                    sqlCriteria = sqlCriteria & ",@Salutation"
                                End If
                                If contactItem.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", contactItem.FirstName)
                                    sqlEqualList = sqlEqualList & ",FirstName"
                                    sqlCriteria = sqlCriteria & ",@FirstName"
                                End If
                                If contactItem.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", contactItem.MiddleName)
                                    sqlEqualList = sqlEqualList & ",MiddleName"
                                    sqlCriteria = sqlCriteria & ",@MiddleName"
                                End If
                                If contactItem.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", contactItem.LastName)
                                    sqlEqualList = sqlEqualList & ",LastName"
                                    sqlCriteria = sqlCriteria & ",@LastName"
                                End If
                                If contactItem.JobTitle <> "" Then
                                    ' This is the contact's JobTitle, stored on its contactsret
                                    ' row and separate from the customer row's JobTitle.
                                    .Parameters.AddWithValue("@JobTitle", contactItem.JobTitle)
                                    sqlEqualList = sqlEqualList & ",JobTitle"
                                    sqlCriteria = sqlCriteria & ",@JobTitle"
                                End If
                                If contactItem.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the contact item. The delete of old
                                    ' contacts above is keyed by cust.ListID instead.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", contactItem.PARENT_IDKEY)
                                    sqlEqualList = sqlEqualList & ",PARENT_IDKEY"
                                    sqlCriteria = sqlCriteria & ",@PARENT_IDKEY"
                                End If
                                If contactItem.SeqNum <> -1 Then
                                    ' -1 means no sequence number, and the column is left out.
                                    ' Otherwise the number is written as text.
                                    .Parameters.AddWithValue("@SeqNum", contactItem.SeqNum.ToString)
                                    sqlEqualList = sqlEqualList & ",SeqNum"
                                    sqlCriteria = sqlCriteria & ",@SeqNum"
                                End If

                                ' Example: "INSERT INTO contactsret (
                                ' ListID,FirstName,LastName,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ListID,@FirstName,@LastName,@PARENT_IDKEY,@SeqNum )".
                                sql = sql & sqlEqualList & " ) VALUES ( " & sqlCriteria & " )"
                                ' Connection, type and text are set on one line, after every
                                ' parameter has been added.
                                .Connection = oConnAccess : .CommandType = CommandType.Text : .CommandText = sql
                            End With
                            ' The contact row is inserted before its additional contacts, so they
                            ' are written after the row their PARENT_IDKEY points to.
                            commandAccess.ExecuteNonQuery()

                            'additionalContactRef
                            DeleteChildRecordFromDB("additionalcontactret", contactItem.ListID)

                            ' The delete just above runs for every contact, including one whose
                            ' own list is empty. So a contact's stale additional-contact rows are
                            ' always cleared. Those rows go into the same additionalcontactret
                            ' table as the customer-level ones, keyed by the contact's ListID
                            ' rather than the customer's.
                            For Each additionalContactRef In contactItem.additionalContactList
                                ' Each nested additional contact starts with empty lists, so
                                ' nothing from the contact insert leaks into its column list.
                                sqlEqualList = "" : sqlCriteria = ""
                                ' A new command per nested row, so no parameters carry over from
                                ' the contact insert or from a previous additional contact.
                                sql = "INSERT INTO additionalcontactret ( " : commandAccess = New OleDbCommand
                                With commandAccess
                                    'additionalContactRef
                                    If additionalContactRef.ContactName <> "" Then
                                        ' The same column layout as the customer-level additional
                                        ' contacts: ContactName first, then ContactValue,
                                        ' PARENT_IDKEY and SeqNum.
                                        .Parameters.AddWithValue("@ContactName", additionalContactRef.ContactName)
                                        ' ContactName opens the nested column list with no comma,
                                        ' the same as at customer level.
                                        sqlEqualList = sqlEqualList & "ContactName"
                                        sqlCriteria = sqlCriteria & "@ContactName"
                                    End If
                                    If additionalContactRef.ContactValue <> "" Then
                                        ' ContactValue is bound as text exactly as given.
                                        .Parameters.AddWithValue("@ContactValue", additionalContactRef.ContactValue)
                                        sqlEqualList = sqlEqualList & ",ContactValue"
                                        sqlCriteria = sqlCriteria & ",@ContactValue"
                                    End If
                                    If additionalContactRef.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY comes from the nested item. The delete that
                                        ' cleared this contact's old rows was keyed by
                                        ' contactItem.ListID.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", additionalContactRef.PARENT_IDKEY)
                                        sqlEqualList = sqlEqualList & ",PARENT_IDKEY"
                                        sqlCriteria = sqlCriteria & ",@PARENT_IDKEY"
                                    End If
                                    ' -1 again means no sequence number, and the column is left
                                    ' out.
                                    If additionalContactRef.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", additionalContactRef.SeqNum.ToString)
                                        sqlEqualList = sqlEqualList & ",SeqNum"
                                        sqlCriteria = sqlCriteria & ",@SeqNum"
                                    End If

                                    ' Example: "INSERT INTO additionalcontactret (
                                    ' ContactName,ContactValue,PARENT_IDKEY ) VALUES (
                                    ' @ContactName,@ContactValue,@PARENT_IDKEY )" when SeqNum is
                                    ' -1.
                                    sql = sql & sqlEqualList & " ) VALUES ( " & sqlCriteria & " )"
                                    ' The nested command gets its connection only after its
                                    ' statement is complete, like every other command in this
                                    ' method.
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' A failure here leaves the current contact's additional contacts
                                ' partly written, and the remaining contacts of this customer are
                                ' skipped.
                                commandAccess.ExecuteNonQuery()
                            Next
                        Next
                        ' Cleared only after every contact of this customer and all of their
                        ' additional contacts are written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' For a nested failure, the statement logged is the additional-contact
                        ' insert, not the contact insert.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & cust.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        ' As in the other passes, the error is recorded with an empty key, and the
                        ' ListID is kept only in the log entry.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' Customers without contacts lose their stored contactsret rows here. This
                    ' delete is outside the Try and runs without checking gCancel.
                    DeleteChildRecordFromDB("contactsret", cust.ListID)
                End If
            Next

            ' The last pass. Once it finishes, the method ends without raising any further event.
            For Each cust In _customerList
                ' Additional-notes pass. As in the other passes, customers with no notes only
                ' have their stored rows deleted.
                If cust.additionalNotesRetList.Count > 0 Then
                    ' The Try holds one customer's whole notes batch, so a failing note ends only
                    ' that customer's batch.
                    Try
                        If gCancel = True Then
                            ' Returning here ends the method after the ship-to, additional-contact
                            ' and contact passes have already run over every customer.
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Old notes are deleted before any new ones exist, so the table has none
                        ' for this customer until the inserts below complete.
                        DeleteChildRecordFromDB("additionalnotesret", cust.ListID)

                        ' Listeners get the table name first, then the status text, once per
                        ' customer with notes.
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        ' Restarted for each customer, like the counters in the other passes.
                        Dim additionalNotesRetCounter As Long = 0

                        ' Notes are inserted in list order, and each one becomes its own
                        ' additionalnotesret row.
                        For Each noteRet In cust.additionalNotesRetList
                            additionalNotesRetCounter = additionalNotesRetCounter + 1
                            ' The counter restarts per customer, while the denominator comes from
                            ' the running total built in the first loop.
                            RaiseEvent ChildRecordEvent(additionalNotesRetCounter, additionalNotesRetCount)
                            ' Reset per note, so each INSERT names only that note's non-empty
                            ' columns.
                            sqlEqualList = "" : sqlCriteria = ""
                            ' A new command per note, so no parameter from the previous note is
                            ' carried into this one.
                            sql = "INSERT INTO additionalnotesret ( " : commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                'additionalNotesRet
                                If noteRet.NoteID <> "" Then
                                    ' NoteID has to be plain integer text. Anything else, or a
                                    ' value above 2147483647, throws and ends this customer's
                                    ' notes batch after the delete.
                                    .Parameters.AddWithValue("@NoteID", Int32.Parse(noteRet.NoteID))
                                    sqlEqualList = sqlEqualList & "NoteID"
                                    sqlCriteria = sqlCriteria & "@NoteID"
                                End If
                                If noteRet.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture like the other
                                    ' dates.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(noteRet.DateNote))
                                    sqlEqualList = sqlEqualList & ",DateNote"
                                    sqlCriteria = sqlCriteria & ",@DateNote"
                                End If
                                If noteRet.Notes <> "" Then
                                    ' The note text is bound exactly as given, with no length
                                    ' check before the database receives it.
                                    .Parameters.AddWithValue("@Notes", noteRet.Notes)
                                    sqlEqualList = sqlEqualList & ",Notes"
                                    sqlCriteria = sqlCriteria & ",@Notes"
                                End If
                                If noteRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the note item, while the delete
                                    ' above was keyed by cust.ListID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", noteRet.PARENT_IDKEY)
                                    sqlEqualList = sqlEqualList & ",PARENT_IDKEY"
                                    sqlCriteria = sqlCriteria & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number. Any other value is written
                                ' as its text form.
                                If noteRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", noteRet.SeqNum.ToString)
                                    sqlEqualList = sqlEqualList & ",SeqNum"
                                    sqlCriteria = sqlCriteria & ",@SeqNum"
                                End If

                                ' Example with every field present: "INSERT INTO
                                ' additionalnotesret ( NoteID,DateNote,Notes,PARENT_IDKEY,SeqNum )
                                ' VALUES ( @NoteID,@DateNote,@Notes,@PARENT_IDKEY,@SeqNum )".
                                sql = sql & sqlEqualList & " ) VALUES ( " & sqlCriteria & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' A failing note stops the rest of this customer's notes, and the
                            ' earlier ones stay written.
                            commandAccess.ExecuteNonQuery()
                        Next
                        ' Raised only after this customer's last note has been written. A failing
                        ' batch skips it.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The entry names the customer's ListID and the last note statement built.
                        ' The pass then continues with the next customer.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & cust.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        ' The error is recorded with an empty key, so the customer is identified
                        ' only by the ListID in the log entry above.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' Customers without notes lose any stored note rows here. The delete is
                    ' outside the Try and runs without checking gCancel.
                    DeleteChildRecordFromDB("additionalnotesret", cust.ListID)
                End If
            Next

        End If
    End Sub

#End Region

End Class
