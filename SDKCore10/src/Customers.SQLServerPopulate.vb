Imports System.Data
Imports System.Data.Odbc
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Security.AccessControl

Partial Public Class Customers

#Region "Database Functions"

    ''' <summary>
    ''' Writes each customer in _customerList to the customer table. A row whose ListID already
    ''' exists is updated and any other is inserted. When gSupportSubTablesPopulate is set, the
    ''' ship-to, additional contact, contact and note child tables are then rewritten in four
    ''' separate passes over the same list. oConnSQL must already be open, because every command
    ''' here runs on it directly and nothing in this method opens or closes it. The list must not be
    ''' Nothing, since the For Each loops sit outside any Try. An empty list writes nothing and
    ''' raises no events. A failure on one customer or on one customer's child set is logged and the
    ''' run moves on; only gCancel ends it early.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _customerList As List(Of Customer))
        ' Text of the existence query for the current customer. It is rebuilt each time the lookup
        ' runs and is read only by the command created right after it, so it never feeds the
        ' UPDATE or INSERT text and never appears in the error log.
        Dim sqlCount As String = ""
        ' Holds the statement being assembled. The same variable serves the customer UPDATE or
        ' INSERT and every INSERT in the four child passes, so at any moment it holds whatever was
        ' built last. Each Catch writes it into the log, which is why its value at the moment of
        ' an exception matters when reading a failure entry.
        Dim sql As String = ""
        ' Comma-separated column names for the INSERT being assembled. It grows in step with
        ' strSQLValues: each If block that adds a name here adds the matching "@name" there in the
        ' same step, so the nth column always lines up with the nth value in the finished
        ' statement.
        Dim strSQLFields As String = ""
        ' Placeholder list matching strSQLFields position by position. Every "@name" written here
        ' also gets a parameter of the same name on the command in the same If block. SQL Server
        ' refuses a statement that uses a variable with no value supplied, so the three additions
        ' must stay together when a column is added or removed.
        Dim strSQLValues As String = ""
        ' Declared outside the loop, so it keeps the last lookup count from one customer to the
        ' next. It starts at 0, which sends the first customer to the INSERT branch when no lookup
        ' runs for it.
        Dim result As Object = 0
        ' Running total of ship-to rows for customers whose own row was written. It becomes the
        ' second argument of ChildRecordEvent in the ship-to pass, while the first argument
        ' restarts for each customer. With two customers holding 4 and 6 rows, the second
        ' customer's rows are reported as 1 to 6 of 10.
        Dim shipToAddressCnt As Int64 = 0
        ' Running total of the additional contacts held directly on each written customer, used as
        ' the denominator of ChildRecordEvent in the second pass. The additional contacts held on
        ' individual contacts, written in the third pass, are not added here or to any other
        ' counter.
        Dim additionalContactCnt As Int64 = 0
        ' Running total of contacts over the written customers, used as the denominator of
        ' ChildRecordEvent in the contacts pass. Only contacts count toward it, not the nested
        ' additional contacts written after each contact row.
        Dim contactsRetCnt As Int64 = 0
        ' Running total of notes over the written customers, used as the denominator of
        ' ChildRecordEvent in the notes pass. Like the other three totals it starts at 0, so for
        ' an empty list every child pass is skipped and these stay 0.
        Dim additionalNotesRetCnt As Int64 = 0

        ' Each customer has its own Try. A parse failure or SQL error on one record is logged, and
        ' the loop continues with the next customer.
        For Each oCustomer In _customerList
            Try
                ' Raised at the top of every iteration, before the cancel check, so listeners see
                ' one status message per customer. When a cancel is pending, the last message
                ' shown belongs to a customer that is then never written.
                RaiseEvent StatusEvent("Sending to database: Customer")
                ' Cancellation is checked once per customer, before any SQL for it runs. Exit Sub
                ' skips the remaining customers and all four child passes. Rows already written
                ' stay in the table.
                If gCancel = True Then
                    ' Raised before leaving so the caller learns the run stopped. No RecordEvent
                    ' or ChildTableEvent follows it, so the last progress figure a listener holds
                    ' is the one reported for the previous customer.
                    RaiseEvent CancelEvent()
                    ' Leaving from inside the Try does not enter the Catch, so a cancel is never
                    ' logged as an error. Because the child passes come after this loop, none of
                    ' them has run yet in this call, and the child tables are left exactly as they
                    ' were before it.
                    Exit Sub
                End If

                ' Or does not short-circuit, so all three conditions are evaluated every time. The
                ' existence lookup runs when user data is supported, when gAppendData is empty, or
                ' when the table already had rows. Otherwise no lookup is made and result is not
                ' reassigned, so the branch below follows whatever value result already holds.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords = True Then
                    ' The count is filtered on ListID alone. ListID reaches the server as a
                    ' parameter value rather than as part of the SQL text, so quotes or other
                    ' characters inside a ListID need no escaping here.
                    sqlCount = "SELECT COUNT(*) FROM customer" & " WHERE ListID = @ListID"
                    ' commandSQL is a shared member reused by every statement in this method.
                    ' Assigning a new command here gives the lookup its own empty parameter
                    ' collection, and the constructor binds it to oConnSQL, which must already be
                    ' open for ExecuteScalar to run.
                    commandSQL = New SqlClient.SqlCommand(sqlCount, oConnSQL)
                    ' If() substitutes "" when ListID is Nothing. AddWithValue with a Nothing
                    ' value would leave the parameter unsupplied and the query would fail.
                    commandSQL.Parameters.AddWithValue("@ListID", If(oCustomer.ListID, ""))
                    ' COUNT(*) comes back as an Int32 boxed in an Object. A value of 0 means no
                    ' row has this ListID.
                    result = commandSQL.ExecuteScalar
                End If

                ' Comparing the boxed count with 0 relies on late binding. Any count above zero
                ' takes the UPDATE branch. If the table holds more than one row with this ListID,
                ' the UPDATE matches all of them, because it filters on ListID alone.
                If result > 0 Then
                    ' Items are appended to this prefix one by one. Because ClassRef_ListID and
                    ' many later columns are appended whatever their value, the SET list is never
                    ' empty, even for a customer whose optional fields are all blank.
                    sql = "UPDATE customer Set "
                    ' Created with no connection and no text. Both are set at the end of the With
                    ' block, once every parameter and the complete SET list with its WHERE clause
                    ' are known.
                    commandSQL = New SqlClient.SqlCommand()
                    ' Every AddWithValue call inside this block goes to the new command, so
                    ' parameter names must be unique within it; each column here adds its
                    ' parameter at most once.
                    With commandSQL
                        ' TimeCreated is the only SET item written without a leading comma, and
                        ' every later item begins with ",", giving for example "UPDATE customer Set
                        ' TimeCreated=@TimeCreated,TimeModified=@TimeModified,Name=@Name ...".
                        ' Without TimeCreated, the comma after "Set" is removed before the WHERE.
                        If oCustomer.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, and the outer Catch logs the customer and skips it. In
                            ' that case the UPDATE is never executed and the counters do not move.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oCustomer.TimeCreated))
                            sql += "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified, EditSequence, Name, FullName and IsActive are assigned
                        ' only when the source has a value. An empty source value therefore leaves
                        ' the stored column unchanged rather than clearing it.
                        If oCustomer.TimeModified <> "" Then
                            ' Parsed here with Convert.ToDateTime and parsed again with
                            ' DateTime.Parse in the LSData step further down. Both follow the
                            ' current culture, so a value accepted here is accepted there as well,
                            ' and one rejected here stops the customer before that step is
                            ' reached.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oCustomer.TimeModified))
                            sql += ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is stored as the text received. Nothing in this method
                        ' parses it or compares it with the value already in the table.
                        If oCustomer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oCustomer.EditSequence)
                            sql += ",EditSequence=@EditSequence"
                        End If

                        ' String values such as Name go through AddWithValue, which infers an
                        ' nvarchar parameter from a .NET String. The value is passed exactly as
                        ' held on the customer object, with no trimming or case change.
                        If oCustomer.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oCustomer.Name)
                            sql += ",Name=@Name"
                        End If

                        ' Name and FullName are checked separately. An empty FullName keeps the
                        ' stored FullName even when a new Name is written in the same UPDATE.
                        If oCustomer.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oCustomer.FullName)
                            sql += ",FullName=@FullName"
                        End If

                        If oCustomer.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False" in any
                            ' letter case, ignoring surrounding spaces. "1", "0" and "Yes" throw,
                            ' and the customer is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oCustomer.IsActive))
                            sql += ",IsActive=@IsActive"
                        End If

                        ' From this field on, most columns follow a second rule. An empty source
                        ' value is bound as NULL, so a value cleared at the source is cleared in
                        ' the table too. The "col=@col" text is appended in both cases, so these
                        ' columns are always part of the SET list.
                        If oCustomer.ClassRef_ListID <> "" Then
                            ' From here the two rules sit side by side in one statement. For
                            ' example, a customer with an empty Name and an empty CompanyName
                            ' keeps its stored Name but gets NULL in CompanyName.
                            .Parameters.AddWithValue("@ClassRef_ListID", oCustomer.ClassRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value. A parameter holding it sends SQL
                            ' NULL, which is how an empty source value clears the column instead
                            ' of writing an empty string.
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        ' Appended after the If, outside both branches, so this assignment is part
                        ' of every UPDATE whatever the source held; only the bound value changes
                        ' between a real value and NULL.
                        sql += ",ClassRef_ListID=@ClassRef_ListID"

                        If oCustomer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oCustomer.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sql += ",ClassRef_FullName=@ClassRef_FullName"

                        ' The parent pair follows the NULL rule field by field. A customer with no
                        ' parent at the source ends with both ParentRef columns NULL, and one
                        ' whose parent is given only by ListID ends with a NULL
                        ' ParentRef_FullName.
                        If oCustomer.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oCustomer.ParentRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ParentRef_ListID", Convert.DBNull)
                        End If
                        sql += ",ParentRef_ListID=@ParentRef_ListID"

                        If oCustomer.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oCustomer.ParentRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ParentRef_FullName", Convert.DBNull)
                        End If
                        sql += ",ParentRef_FullName=@ParentRef_FullName"

                        ' Int32.Parse accepts only whole numbers, so text such as "2.0" throws.
                        ' Like the first five fields, Sublevel is skipped when empty, which keeps
                        ' the stored value.
                        If oCustomer.Sublevel <> "" Then
                            ' Int32.Parse also accepts surrounding spaces and a leading sign, so "
                            ' 3 " is bound as 3 and "-1" as -1. Text beyond the Int32 range throws
                            ' an overflow and the customer is skipped like any other parse
                            ' failure.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(oCustomer.Sublevel))
                            sql += ",Sublevel=@Sublevel"
                        End If

                        ' The test compares with "" only. A value made of spaces, such as " ", is
                        ' not empty, so it is written as spaces rather than NULL; nothing in this
                        ' method trims values.
                        If oCustomer.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", oCustomer.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", Convert.DBNull)
                        End If
                        sql += ",CompanyName=@CompanyName"

                        If oCustomer.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", oCustomer.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        sql += ",Salutation=@Salutation"

                        ' FirstName, MiddleName and LastName are cleared one by one. A source that
                        ' now has only LastName leaves FirstName and MiddleName NULL after the
                        ' update, even if the table held values for them before.
                        If oCustomer.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", oCustomer.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        sql += ",FirstName=@FirstName"

                        If oCustomer.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", oCustomer.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        sql += ",MiddleName=@MiddleName"

                        If oCustomer.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", oCustomer.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        sql += ",LastName=@LastName"

                        If oCustomer.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", oCustomer.Suffix)
                        Else
                            .Parameters.AddWithValue("@Suffix", Convert.DBNull)
                        End If
                        sql += ",Suffix=@Suffix"

                        ' PrintAs follows the same NULL rule as the name parts above it.
                        If oCustomer.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", oCustomer.PrintAs)
                        Else
                            .Parameters.AddWithValue("@PrintAs", Convert.DBNull)
                        End If
                        sql += ",PrintAs=@PrintAs"

                        ' Every billing address part is nulled on empty. An address that lost a
                        ' line at the source loses it here too.
                        If oCustomer.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oCustomer.BillAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr1", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Addr1=@BillAddress_Addr1"

                        If oCustomer.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oCustomer.BillAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr2", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Addr2=@BillAddress_Addr2"

                        If oCustomer.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oCustomer.BillAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr3", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Addr3=@BillAddress_Addr3"

                        If oCustomer.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oCustomer.BillAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr4", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Addr4=@BillAddress_Addr4"

                        If oCustomer.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oCustomer.BillAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Addr5", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Addr5=@BillAddress_Addr5"

                        If oCustomer.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oCustomer.BillAddress_City)
                        Else
                            .Parameters.AddWithValue("@BillAddress_City", Convert.DBNull)
                        End If
                        sql += ",BillAddress_City=@BillAddress_City"

                        If oCustomer.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oCustomer.BillAddress_State)
                        Else
                            .Parameters.AddWithValue("@BillAddress_State", Convert.DBNull)
                        End If
                        sql += ",BillAddress_State=@BillAddress_State"

                        If oCustomer.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oCustomer.BillAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@BillAddress_PostalCode", Convert.DBNull)
                        End If
                        sql += ",BillAddress_PostalCode=@BillAddress_PostalCode"

                        ' Country and Note are handled like the address lines: each is written or
                        ' cleared on its own, so a change in one billing part never touches
                        ' another.
                        If oCustomer.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oCustomer.BillAddress_Country)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Country", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Country=@BillAddress_Country"

                        If oCustomer.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oCustomer.BillAddress_Note)
                        Else
                            .Parameters.AddWithValue("@BillAddress_Note", Convert.DBNull)
                        End If
                        sql += ",BillAddress_Note=@BillAddress_Note"

                        ' The shipping address parts follow the same rule as the billing address:
                        ' empty becomes NULL.
                        If oCustomer.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oCustomer.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If oCustomer.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oCustomer.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If oCustomer.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oCustomer.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If oCustomer.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oCustomer.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If oCustomer.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oCustomer.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If oCustomer.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oCustomer.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_City=@ShipAddress_City"

                        If oCustomer.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oCustomer.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_State=@ShipAddress_State"

                        If oCustomer.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oCustomer.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If oCustomer.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oCustomer.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Country=@ShipAddress_Country"

                        If oCustomer.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oCustomer.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sql += ",ShipAddress_Note=@ShipAddress_Note"

                        ' Phone, Mobile, Pager, AltPhone and Fax are stored as text and each is
                        ' nulled on its own when empty. Formatting such as spaces, dashes or
                        ' brackets is kept exactly as received.
                        If oCustomer.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", oCustomer.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        sql += ",Phone=@Phone"

                        If oCustomer.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", oCustomer.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        sql += ",Mobile=@Mobile"

                        If oCustomer.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", oCustomer.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        sql += ",Pager=@Pager"

                        If oCustomer.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", oCustomer.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        sql += ",AltPhone=@AltPhone"

                        If oCustomer.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", oCustomer.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        sql += ",Fax=@Fax"

                        ' Email is bound as plain text. Nothing in this method checks its format
                        ' before it is written.
                        If oCustomer.Email <> "" Then
                            .Parameters.AddWithValue("@Email", oCustomer.Email)
                        Else
                            .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        sql += ",Email=@Email"

                        ' Contact and AltContact are single text columns on the customer row. They
                        ' are separate from the rows the contacts pass writes to contactsret, and
                        ' an update here does not touch those rows.
                        If oCustomer.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", oCustomer.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", Convert.DBNull)
                        End If
                        sql += ",Contact=@Contact"

                        If oCustomer.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", oCustomer.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", Convert.DBNull)
                        End If
                        sql += ",AltContact=@AltContact"

                        ' Each ListID/FullName reference pair is handled field by field. One half
                        ' of a pair can be NULL while the other half holds a value.
                        If oCustomer.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", oCustomer.CustomerTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", Convert.DBNull)
                        End If
                        sql += ",CustomerTypeRef_ListID=@CustomerTypeRef_ListID"

                        If oCustomer.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", oCustomer.CustomerTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", Convert.DBNull)
                        End If
                        sql += ",CustomerTypeRef_FullName=@CustomerTypeRef_FullName"

                        If oCustomer.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oCustomer.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sql += ",TermsRef_ListID=@TermsRef_ListID"

                        If oCustomer.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oCustomer.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sql += ",TermsRef_FullName=@TermsRef_FullName"

                        ' The sales rep pair follows the same field-by-field rule as the type and
                        ' terms pairs above.
                        If oCustomer.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oCustomer.SalesRepRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_ListID", Convert.DBNull)
                        End If
                        sql += ",SalesRepRef_ListID=@SalesRepRef_ListID"

                        If oCustomer.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oCustomer.SalesRepRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesRepRef_FullName", Convert.DBNull)
                        End If
                        sql += ",SalesRepRef_FullName=@SalesRepRef_FullName"


                        ' Convert.ToDecimal uses the invariant culture, so "1234.50" becomes
                        ' 1234.5 whatever the current culture is. An empty balance is written as
                        ' NULL, replacing any stored balance.
                        If oCustomer.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(oCustomer.Balance, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@Balance", Convert.DBNull)
                        End If
                        sql += ",Balance=@Balance"

                        ' OpenBalanceDate is nulled on empty, unlike the job dates further down,
                        ' which keep their stored value when the source has none.
                        If oCustomer.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(oCustomer.OpenBalanceDate))
                        Else
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.DBNull)
                        End If
                        sql += ",OpenBalanceDate=@OpenBalanceDate"

                        If oCustomer.TotalBalance <> "" Then
                            ' TotalBalance is converted like Balance. Under the invariant culture
                            ' a comma is read as a group separator, so "1,234.50" becomes 1234.5.
                            ' Text the decimal parser cannot read throws, and the customer is
                            ' skipped.
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(oCustomer.TotalBalance, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@TotalBalance", Convert.DBNull)
                        End If
                        sql += ",TotalBalance=@TotalBalance"

                        If oCustomer.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oCustomer.SalesTaxCodeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Convert.DBNull)
                        End If
                        sql += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"

                        If oCustomer.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oCustomer.SalesTaxCodeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Convert.DBNull)
                        End If
                        sql += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"

                        ' The item sales tax pair is stored as two independent columns, like every
                        ' other reference pair in this statement.
                        If oCustomer.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oCustomer.ItemSalesTaxRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", Convert.DBNull)
                        End If
                        sql += ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"

                        If oCustomer.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oCustomer.ItemSalesTaxRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", Convert.DBNull)
                        End If
                        sql += ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"

                        If oCustomer.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", oCustomer.SalesTaxCountry)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCountry", Convert.DBNull)
                        End If
                        sql += ",SalesTaxCountry=@SalesTaxCountry"

                        ' ResaleNumber and AccountNumber are stored as text, not as numbers, so a
                        ' value such as "00123" keeps its leading zeros.
                        If oCustomer.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", oCustomer.ResaleNumber)
                        Else
                            .Parameters.AddWithValue("@ResaleNumber", Convert.DBNull)
                        End If
                        sql += ",ResaleNumber=@ResaleNumber"

                        If oCustomer.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", oCustomer.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        sql += ",AccountNumber=@AccountNumber"

                        If oCustomer.CreditLimit <> "" Then
                            ' CreditLimit is converted with the invariant culture, like Balance.
                            ' An empty value writes NULL and replaces any stored limit.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(oCustomer.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                        Else
                            .Parameters.AddWithValue("@CreditLimit", Convert.DBNull)
                        End If
                        sql += ",CreditLimit=@CreditLimit"

                        If oCustomer.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", oCustomer.PFDPaymentMethodRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", Convert.DBNull)
                        End If
                        sql += ",PFDPaymentMethodRef_ListID=@PFDPaymentMethodRef_ListID"

                        If oCustomer.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", oCustomer.PFDPaymentMethodRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", Convert.DBNull)
                        End If
                        sql += ",PFDPaymentMethodRef_FullName=@PFDPaymentMethodRef_FullName"

                        ' CreditCardNumber is set to NULL when empty. The five card fields after
                        ' it are written only when present, so an empty source value keeps
                        ' whatever those columns already hold.
                        If oCustomer.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", oCustomer.CreditCardNumber)
                        Else
                            .Parameters.AddWithValue("@CreditCardNumber", Convert.DBNull)
                        End If
                        sql += ",CreditCardNumber=@CreditCardNumber"

                        ' Expiration month and year go through Int32.Parse, so a non-numeric value
                        ' throws and the whole customer is skipped.
                        If oCustomer.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(oCustomer.ExpirationMonth))
                            sql += ",ExpirationMonth=@ExpirationMonth"
                        End If

                        If oCustomer.ExpirationYear <> "" Then
                            ' No range is checked here. A month of "13" is bound as 13, and a year
                            ' of "2" as 2. Only text that is not a whole number throws.
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(oCustomer.ExpirationYear))
                            sql += ",ExpirationYear=@ExpirationYear"
                        End If

                        ' NameOnCard, CreditCardAddress and CreditCardPostalCode are plain text,
                        ' and each is added to the SET list only when it has a value.
                        If oCustomer.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", oCustomer.NameOnCard)
                            sql += ",NameOnCard=@NameOnCard"
                        End If

                        If oCustomer.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", oCustomer.CreditCardAddress)
                            sql += ",CreditCardAddress=@CreditCardAddress"
                        End If

                        If oCustomer.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", oCustomer.CreditCardPostalCode)
                            sql += ",CreditCardPostalCode=@CreditCardPostalCode"
                        End If

                        ' JobStatus is text and is nulled when empty. The three job dates and
                        ' JobDesc that follow keep their stored values instead.
                        If oCustomer.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", oCustomer.JobStatus)
                        Else
                            .Parameters.AddWithValue("@JobStatus", Convert.DBNull)
                        End If
                        sql += ",JobStatus=@JobStatus"

                        ' The three job dates and JobDesc are assigned only when present, so an
                        ' empty source value leaves the stored value in place.
                        If oCustomer.JobStartDate <> "" Then
                            ' Parsed with the current culture, the same way as TimeCreated. An
                            ' unreadable job date stops the whole customer, not just this column.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(oCustomer.JobStartDate))
                            sql += ",JobStartDate=@JobStartDate"
                        End If

                        If oCustomer.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(oCustomer.JobProjectedEndDate))
                            sql += ",JobProjectedEndDate=@JobProjectedEndDate"
                        End If

                        If oCustomer.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(oCustomer.JobEndDate))
                            sql += ",JobEndDate=@JobEndDate"
                        End If

                        If oCustomer.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", oCustomer.JobDesc)
                            sql += ",JobDesc=@JobDesc"
                        End If

                        If oCustomer.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", oCustomer.JobTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@JobTypeRef_ListID", Convert.DBNull)
                        End If
                        sql += ",JobTypeRef_ListID=@JobTypeRef_ListID"

                        If oCustomer.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", oCustomer.JobTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@JobTypeRef_FullName", Convert.DBNull)
                        End If
                        sql += ",JobTypeRef_FullName=@JobTypeRef_FullName"

                        ' This is the single Notes column on the customer row. The notes pass
                        ' later replaces the separate additionalnotesret rows, and an empty Notes
                        ' here has no effect on them.
                        If oCustomer.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", oCustomer.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sql += ",Notes=@Notes"

                        If oCustomer.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", oCustomer.PriceLevelRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", Convert.DBNull)
                        End If
                        sql += ",PriceLevelRef_ListID=@PriceLevelRef_ListID"

                        If oCustomer.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", oCustomer.PriceLevelRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", Convert.DBNull)
                        End If
                        sql += ",PriceLevelRef_FullName=@PriceLevelRef_FullName"

                        ' ExternalGUID is bound as text and assigned only when present. An empty
                        ' value never clears a stored GUID.
                        If oCustomer.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oCustomer.ExternalGUID)
                            sql += ",ExternalGUID=@ExternalGUID"
                        End If

                        ' TaxRegistrationNumber is stored as text and cleared when empty.
                        If oCustomer.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", oCustomer.TaxRegistrationNumber)
                        Else
                            .Parameters.AddWithValue("@TaxRegistrationNumber", Convert.DBNull)
                        End If
                        sql += ",TaxRegistrationNumber=@TaxRegistrationNumber"

                        If oCustomer.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oCustomer.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sql += ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If oCustomer.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oCustomer.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sql += ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        ' DeliveryMethod and PreferredDeliveryMethod are separate columns. Each is
                        ' written or nulled on its own, so they can differ in the stored row.
                        If oCustomer.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", oCustomer.DeliveryMethod)
                        Else
                            .Parameters.AddWithValue("@DeliveryMethod", Convert.DBNull)
                        End If
                        sql += ",DeliveryMethod=@DeliveryMethod"

                        ' The customer's JobTitle is written here. Each contact's own JobTitle
                        ' goes to contactsret in the contacts pass.
                        If oCustomer.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", oCustomer.JobTitle)
                        Else
                            .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        sql += ",JobTitle=@JobTitle"

                        ' Cc is stored as text and cleared when empty, like Email.
                        If oCustomer.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", oCustomer.Cc)
                        Else
                            .Parameters.AddWithValue("@Cc", Convert.DBNull)
                        End If
                        sql += ",Cc=@Cc"

                        If oCustomer.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", oCustomer.PreferredDeliveryMethod)
                        Else
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", Convert.DBNull)
                        End If
                        sql += ",PreferredDeliveryMethod=@PreferredDeliveryMethod"

                        ' The fifteen custom fields are always in the SET list and become NULL
                        ' when empty.
                        If oCustomer.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oCustomer.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        sql += ",CustomField1=@CustomField1"

                        If oCustomer.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oCustomer.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sql += ",CustomField2=@CustomField2"

                        If oCustomer.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oCustomer.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sql += ",CustomField3=@CustomField3"

                        If oCustomer.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oCustomer.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sql += ",CustomField4=@CustomField4"

                        If oCustomer.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oCustomer.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sql += ",CustomField5=@CustomField5"

                        If oCustomer.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oCustomer.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sql += ",CustomField6=@CustomField6"

                        If oCustomer.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oCustomer.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sql += ",CustomField7=@CustomField7"

                        If oCustomer.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oCustomer.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sql += ",CustomField8=@CustomField8"

                        If oCustomer.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oCustomer.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sql += ",CustomField9=@CustomField9"

                        ' The custom fields are independent. Clearing CustomField10 at the source
                        ' does not affect CustomField9 or CustomField11.
                        If oCustomer.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oCustomer.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sql += ",CustomField10=@CustomField10"

                        If oCustomer.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oCustomer.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sql += ",CustomField11=@CustomField11"

                        If oCustomer.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oCustomer.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sql += ",CustomField12=@CustomField12"

                        If oCustomer.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oCustomer.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sql += ",CustomField13=@CustomField13"

                        If oCustomer.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oCustomer.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sql += ",CustomField14=@CustomField14"

                        If oCustomer.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oCustomer.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sql += ",CustomField15=@CustomField15"

                        ' UserData is assigned only when the source has a value, so an update
                        ' never clears UserData already stored in the table.
                        If oCustomer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oCustomer.UserData)
                            sql += ",UserData=@UserData"
                        End If

                        ' Both times are parsed again with DateTime.Parse, so an empty or
                        ' unreadable TimeCreated or TimeModified throws here and the outer Catch
                        ' skips the whole update. Equal times give "QBAdded". A TimeCreated
                        ' earlier than TimeModified gives "QBUpdated": created at 10:00 and
                        ' modified at 11:30 is tagged "QBUpdated". A TimeModified earlier than
                        ' TimeCreated matches neither branch, so LSData is left out and its stored
                        ' value is unchanged.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' This comparison is made only when gSetLSDataQBAddedQBUpdated is
                            ' True. When it is False, LSData is never part of the SET list, and no
                            ' time is parsed a second time.
                            If (DateTime.Parse(oCustomer.TimeCreated) = DateTime.Parse(oCustomer.TimeModified)) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                sql += ",LSData=@LSData"
                            ElseIf (DateTime.Parse(oCustomer.TimeCreated) < DateTime.Parse(oCustomer.TimeModified)) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                sql += ",LSData=@LSData"
                            End If
                        End If

                        ' Worked example: with TimeCreated empty and TimeModified present, the
                        ' text begins "UPDATE customer Set ,TimeModified=@TimeModified" and
                        ' becomes "UPDATE customer Set TimeModified=@TimeModified". When
                        ' TimeCreated is present the pattern does not occur, and the text is
                        ' unchanged.
                        sql = sql.Replace("UPDATE customer Set ,", "UPDATE customer Set ")
                        ' The row is matched on ListID. The clause is appended last so that it
                        ' follows every SET item, and @ListID is used only here, never in the SET
                        ' list.
                        If oCustomer.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oCustomer.ListID)
                            sql += " WHERE ListID=@ListID"
                        End If

                        ' The command runs on the shared oConnSQL. No transaction is attached
                        ' here, so each customer's UPDATE stands on its own regardless of what
                        ' happens to later customers.
                        .Connection = oConnSQL
                        ' Text is the default command type. Setting it states that CommandText is
                        ' a plain SQL statement and not the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' Assigned last, so the executed text includes the comma fix and the WHERE
                        ' clause built just above.
                        .CommandText = sql
                    End With

                    ' The rows-affected result is not checked. gRowsUpdated rises by one for every
                    ' UPDATE that executes, even one that matched no row.
                    commandSQL.ExecuteNonQuery()
                    ' Counted only after the statement returns. A customer that throws adds to
                    ' neither gRowsUpdated nor gRowsAdded.
                    gRowsUpdated += 1

                Else
                    ' strSQLFields and strSQLValues are shared with earlier customers and the
                    ' child passes, so they are cleared before each INSERT is assembled.
                    strSQLFields = ""
                    strSQLValues = ""
                    ' An empty source value leaves its column out of the INSERT entirely, so the
                    ' column's default, or NULL, applies to it. This differs from the UPDATE
                    ' branch, where most empty values are written as NULL explicitly.
                    sql = "INSERT INTO customer ( "
                    ' A fresh command, so no parameter from the lookup or from an earlier
                    ' customer's statement is carried into this INSERT.
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        ' ListID is the only INSERT column written without a leading comma. The
                        ' column list is well formed only when ListID is non-empty, giving for
                        ' example "( ListID,TimeCreated,Name ) VALUES ( @ListID,@TimeCreated,@Name
                        ' )".
                        If oCustomer.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", oCustomer.ListID)

                            strSQLFields = strSQLFields & "ListID"
                            strSQLValues = strSQLValues & "@ListID"
                        End If

                        ' Times are parsed the same way as in the UPDATE branch, so a customer
                        ' with an unreadable time fails whichever branch it takes.
                        If oCustomer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oCustomer.TimeCreated))
                            strSQLFields = strSQLFields & ",TimeCreated"
                            strSQLValues = strSQLValues & ",@TimeCreated"
                        End If

                        If oCustomer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oCustomer.TimeModified))
                            strSQLFields = strSQLFields & ",TimeModified"
                            strSQLValues = strSQLValues & ",@TimeModified"
                        End If

                        ' EditSequence is listed only when present. A new row without it takes the
                        ' column default.
                        If oCustomer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oCustomer.EditSequence)
                            strSQLFields = strSQLFields & ",EditSequence"
                            strSQLValues = strSQLValues & ",@EditSequence"
                        End If

                        If oCustomer.Name <> "" Then
                            .Parameters.AddWithValue("@Name", oCustomer.Name)
                            strSQLFields = strSQLFields & ",Name"
                            strSQLValues = strSQLValues & ",@Name"
                        End If

                        If oCustomer.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", oCustomer.FullName)
                            strSQLFields = strSQLFields & ",FullName"
                            strSQLValues = strSQLValues & ",@FullName"
                        End If

                        ' Convert.ToBoolean turns "true" or "TRUE" into True, which AddWithValue
                        ' sends as a bit parameter. Any other text throws, and no row is inserted.
                        If oCustomer.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(oCustomer.IsActive))
                            strSQLFields = strSQLFields & ",IsActive"
                            strSQLValues = strSQLValues & ",@IsActive"
                        End If

                        ' In the INSERT every reference column is listed only when it has a value.
                        ' A customer with a ClassRef_ListID and no ClassRef_FullName inserts only
                        ' the first column and leaves the second to its default.
                        If oCustomer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oCustomer.ClassRef_ListID)
                            strSQLFields = strSQLFields & ",ClassRef_ListID"
                            strSQLValues = strSQLValues & ",@ClassRef_ListID"
                        End If

                        If oCustomer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oCustomer.ClassRef_FullName)
                            strSQLFields = strSQLFields & ",ClassRef_FullName"
                            strSQLValues = strSQLValues & ",@ClassRef_FullName"
                        End If

                        If oCustomer.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", oCustomer.ParentRef_ListID)
                            strSQLFields = strSQLFields & ",ParentRef_ListID"
                            strSQLValues = strSQLValues & ",@ParentRef_ListID"
                        End If

                        If oCustomer.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", oCustomer.ParentRef_FullName)
                            strSQLFields = strSQLFields & ",ParentRef_FullName"
                            strSQLValues = strSQLValues & ",@ParentRef_FullName"
                        End If

                        If oCustomer.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(oCustomer.Sublevel))
                            strSQLFields = strSQLFields & ",Sublevel"
                            strSQLValues = strSQLValues & ",@Sublevel"
                        End If

                        ' CompanyName, the name parts and PrintAs are omitted when empty, so a new
                        ' row takes column defaults for them rather than explicit NULLs.
                        If oCustomer.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", oCustomer.CompanyName)
                            strSQLFields = strSQLFields & ",CompanyName"
                            strSQLValues = strSQLValues & ",@CompanyName"
                        End If

                        If oCustomer.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", oCustomer.Salutation)
                            strSQLFields = strSQLFields & ",Salutation"
                            strSQLValues = strSQLValues & ",@Salutation"
                        End If

                        If oCustomer.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", oCustomer.FirstName)
                            strSQLFields = strSQLFields & ",FirstName"
                            strSQLValues = strSQLValues & ",@FirstName"
                        End If

                        If oCustomer.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", oCustomer.MiddleName)
                            strSQLFields = strSQLFields & ",MiddleName"
                            strSQLValues = strSQLValues & ",@MiddleName"
                        End If

                        If oCustomer.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", oCustomer.LastName)
                            strSQLFields = strSQLFields & ",LastName"
                            strSQLValues = strSQLValues & ",@LastName"
                        End If

                        If oCustomer.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", oCustomer.Suffix)
                            strSQLFields = strSQLFields & ",Suffix"
                            strSQLValues = strSQLValues & ",@Suffix"
                        End If

                        If oCustomer.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", oCustomer.PrintAs)
                            strSQLFields = strSQLFields & ",PrintAs"
                            strSQLValues = strSQLValues & ",@PrintAs"
                        End If

                        ' Billing lines are listed one by one. A customer with only Addr1 and City
                        ' inserts just those two address columns, and the other billing columns
                        ' take their defaults.
                        If oCustomer.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oCustomer.BillAddress_Addr1)
                            strSQLFields = strSQLFields & ",BillAddress_Addr1"
                            strSQLValues = strSQLValues & ",@BillAddress_Addr1"
                        End If

                        If oCustomer.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oCustomer.BillAddress_Addr2)
                            strSQLFields = strSQLFields & ",BillAddress_Addr2"
                            strSQLValues = strSQLValues & ",@BillAddress_Addr2"
                        End If

                        If oCustomer.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oCustomer.BillAddress_Addr3)
                            strSQLFields = strSQLFields & ",BillAddress_Addr3"
                            strSQLValues = strSQLValues & ",@BillAddress_Addr3"
                        End If

                        If oCustomer.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oCustomer.BillAddress_Addr4)
                            strSQLFields = strSQLFields & ",BillAddress_Addr4"
                            strSQLValues = strSQLValues & ",@BillAddress_Addr4"
                        End If

                        If oCustomer.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oCustomer.BillAddress_Addr5)
                            strSQLFields = strSQLFields & ",BillAddress_Addr5"
                            strSQLValues = strSQLValues & ",@BillAddress_Addr5"
                        End If

                        If oCustomer.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oCustomer.BillAddress_City)
                            strSQLFields = strSQLFields & ",BillAddress_City"
                            strSQLValues = strSQLValues & ",@BillAddress_City"
                        End If

                        If oCustomer.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oCustomer.BillAddress_State)
                            strSQLFields = strSQLFields & ",BillAddress_State"
                            strSQLValues = strSQLValues & ",@BillAddress_State"
                        End If

                        If oCustomer.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oCustomer.BillAddress_PostalCode)
                            strSQLFields = strSQLFields & ",BillAddress_PostalCode"
                            strSQLValues = strSQLValues & ",@BillAddress_PostalCode"
                        End If

                        If oCustomer.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oCustomer.BillAddress_Country)
                            strSQLFields = strSQLFields & ",BillAddress_Country"
                            strSQLValues = strSQLValues & ",@BillAddress_Country"
                        End If

                        If oCustomer.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oCustomer.BillAddress_Note)
                            strSQLFields = strSQLFields & ",BillAddress_Note"
                            strSQLValues = strSQLValues & ",@BillAddress_Note"
                        End If

                        If oCustomer.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oCustomer.ShipAddress_Addr1)
                            strSQLFields = strSQLFields & ",ShipAddress_Addr1"
                            strSQLValues = strSQLValues & ",@ShipAddress_Addr1"
                        End If

                        If oCustomer.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oCustomer.ShipAddress_Addr2)
                            strSQLFields = strSQLFields & ",ShipAddress_Addr2"
                            strSQLValues = strSQLValues & ",@ShipAddress_Addr2"
                        End If

                        If oCustomer.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oCustomer.ShipAddress_Addr3)
                            strSQLFields = strSQLFields & ",ShipAddress_Addr3"
                            strSQLValues = strSQLValues & ",@ShipAddress_Addr3"
                        End If

                        If oCustomer.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oCustomer.ShipAddress_Addr4)
                            strSQLFields = strSQLFields & ",ShipAddress_Addr4"
                            strSQLValues = strSQLValues & ",@ShipAddress_Addr4"
                        End If

                        If oCustomer.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oCustomer.ShipAddress_Addr5)
                            strSQLFields = strSQLFields & ",ShipAddress_Addr5"
                            strSQLValues = strSQLValues & ",@ShipAddress_Addr5"
                        End If

                        If oCustomer.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oCustomer.ShipAddress_City)
                            strSQLFields = strSQLFields & ",ShipAddress_City"
                            strSQLValues = strSQLValues & ",@ShipAddress_City"
                        End If

                        If oCustomer.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oCustomer.ShipAddress_State)
                            strSQLFields = strSQLFields & ",ShipAddress_State"
                            strSQLValues = strSQLValues & ",@ShipAddress_State"
                        End If

                        If oCustomer.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oCustomer.ShipAddress_PostalCode)
                            strSQLFields = strSQLFields & ",ShipAddress_PostalCode"
                            strSQLValues = strSQLValues & ",@ShipAddress_PostalCode"
                        End If

                        If oCustomer.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oCustomer.ShipAddress_Country)
                            strSQLFields = strSQLFields & ",ShipAddress_Country"
                            strSQLValues = strSQLValues & ",@ShipAddress_Country"
                        End If

                        If oCustomer.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oCustomer.ShipAddress_Note)
                            strSQLFields = strSQLFields & ",ShipAddress_Note"
                            strSQLValues = strSQLValues & ",@ShipAddress_Note"
                        End If

                        ' Contact numbers follow the same omit-when-empty rule in the INSERT and
                        ' are stored exactly as received.
                        If oCustomer.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", oCustomer.Phone)
                            strSQLFields = strSQLFields & ",Phone"
                            strSQLValues = strSQLValues & ",@Phone"
                        End If

                        If oCustomer.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", oCustomer.Mobile)
                            strSQLFields = strSQLFields & ",Mobile"
                            strSQLValues = strSQLValues & ",@Mobile"
                        End If

                        If oCustomer.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", oCustomer.Pager)
                            strSQLFields = strSQLFields & ",Pager"
                            strSQLValues = strSQLValues & ",@Pager"
                        End If

                        If oCustomer.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", oCustomer.AltPhone)
                            strSQLFields = strSQLFields & ",AltPhone"
                            strSQLValues = strSQLValues & ",@AltPhone"
                        End If

                        If oCustomer.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", oCustomer.Fax)
                            strSQLFields = strSQLFields & ",Fax"
                            strSQLValues = strSQLValues & ",@Fax"
                        End If

                        If oCustomer.Email <> "" Then
                            .Parameters.AddWithValue("@Email", oCustomer.Email)
                            strSQLFields = strSQLFields & ",Email"
                            strSQLValues = strSQLValues & ",@Email"
                        End If

                        If oCustomer.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", oCustomer.Contact)
                            strSQLFields = strSQLFields & ",Contact"
                            strSQLValues = strSQLValues & ",@Contact"
                        End If

                        If oCustomer.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", oCustomer.AltContact)
                            strSQLFields = strSQLFields & ",AltContact"
                            strSQLValues = strSQLValues & ",@AltContact"
                        End If

                        ' The customer type pair is listed field by field, so a new row can hold a
                        ' ListID without a FullName, or the reverse.
                        If oCustomer.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", oCustomer.CustomerTypeRef_ListID)
                            strSQLFields = strSQLFields & ",CustomerTypeRef_ListID"
                            strSQLValues = strSQLValues & ",@CustomerTypeRef_ListID"
                        End If

                        If oCustomer.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", oCustomer.CustomerTypeRef_FullName)
                            strSQLFields = strSQLFields & ",CustomerTypeRef_FullName"
                            strSQLValues = strSQLValues & ",@CustomerTypeRef_FullName"
                        End If

                        If oCustomer.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oCustomer.TermsRef_ListID)
                            strSQLFields = strSQLFields & ",TermsRef_ListID"
                            strSQLValues = strSQLValues & ",@TermsRef_ListID"
                        End If

                        If oCustomer.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oCustomer.TermsRef_FullName)
                            strSQLFields = strSQLFields & ",TermsRef_FullName"
                            strSQLValues = strSQLValues & ",@TermsRef_FullName"
                        End If

                        If oCustomer.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oCustomer.SalesRepRef_ListID)
                            strSQLFields = strSQLFields & ",SalesRepRef_ListID"
                            strSQLValues = strSQLValues & ",@SalesRepRef_ListID"
                        End If

                        If oCustomer.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oCustomer.SalesRepRef_FullName)
                            strSQLFields = strSQLFields & ",SalesRepRef_FullName"
                            strSQLValues = strSQLValues & ",@SalesRepRef_FullName"
                        End If


                        ' Balance uses the invariant culture here as in the UPDATE branch, so the
                        ' same text gives the same stored number whether the row is inserted or
                        ' updated.
                        If oCustomer.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(oCustomer.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            strSQLFields = strSQLFields & ",Balance"
                            strSQLValues = strSQLValues & ",@Balance"
                        End If

                        ' OpenBalanceDate is omitted when empty in the INSERT, whereas the UPDATE
                        ' branch writes NULL for it. A new row without it takes the column
                        ' default.
                        If oCustomer.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(oCustomer.OpenBalanceDate))
                            strSQLFields = strSQLFields & ",OpenBalanceDate"
                            strSQLValues = strSQLValues & ",@OpenBalanceDate"
                        End If

                        If oCustomer.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(oCustomer.TotalBalance, System.Globalization.CultureInfo.InvariantCulture))
                            strSQLFields = strSQLFields & ",TotalBalance"
                            strSQLValues = strSQLValues & ",@TotalBalance"
                        End If

                        If oCustomer.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oCustomer.SalesTaxCodeRef_ListID)
                            strSQLFields = strSQLFields & ",SalesTaxCodeRef_ListID"
                            strSQLValues = strSQLValues & ",@SalesTaxCodeRef_ListID"
                        End If

                        If oCustomer.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oCustomer.SalesTaxCodeRef_FullName)
                            strSQLFields = strSQLFields & ",SalesTaxCodeRef_FullName"
                            strSQLValues = strSQLValues & ",@SalesTaxCodeRef_FullName"
                        End If

                        If oCustomer.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oCustomer.ItemSalesTaxRef_ListID)
                            strSQLFields = strSQLFields & ",ItemSalesTaxRef_ListID"
                            strSQLValues = strSQLValues & ",@ItemSalesTaxRef_ListID"
                        End If

                        If oCustomer.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oCustomer.ItemSalesTaxRef_FullName)
                            strSQLFields = strSQLFields & ",ItemSalesTaxRef_FullName"
                            strSQLValues = strSQLValues & ",@ItemSalesTaxRef_FullName"
                        End If

                        If oCustomer.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", oCustomer.SalesTaxCountry)
                            strSQLFields = strSQLFields & ",SalesTaxCountry"
                            strSQLValues = strSQLValues & ",@SalesTaxCountry"
                        End If

                        If oCustomer.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", oCustomer.ResaleNumber)
                            strSQLFields = strSQLFields & ",ResaleNumber"
                            strSQLValues = strSQLValues & ",@ResaleNumber"
                        End If

                        If oCustomer.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", oCustomer.AccountNumber)
                            strSQLFields = strSQLFields & ",AccountNumber"
                            strSQLValues = strSQLValues & ",@AccountNumber"
                        End If

                        ' CreditLimit follows the Balance conversion. An empty value leaves the
                        ' column out, so its default applies.
                        If oCustomer.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(oCustomer.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            strSQLFields = strSQLFields & ",CreditLimit"
                            strSQLValues = strSQLValues & ",@CreditLimit"
                        End If

                        If oCustomer.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", oCustomer.PFDPaymentMethodRef_ListID)
                            strSQLFields = strSQLFields & ",PFDPaymentMethodRef_ListID"
                            strSQLValues = strSQLValues & ",@PFDPaymentMethodRef_ListID"
                        End If

                        If oCustomer.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", oCustomer.PFDPaymentMethodRef_FullName)
                            strSQLFields = strSQLFields & ",PFDPaymentMethodRef_FullName"
                            strSQLValues = strSQLValues & ",@PFDPaymentMethodRef_FullName"
                        End If

                        ' In the INSERT, every card field is omitted when empty, CreditCardNumber
                        ' included. Only the UPDATE branch writes NULL for an empty
                        ' CreditCardNumber.
                        If oCustomer.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", oCustomer.CreditCardNumber)
                            strSQLFields = strSQLFields & ",CreditCardNumber"
                            strSQLValues = strSQLValues & ",@CreditCardNumber"
                        End If

                        If oCustomer.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(oCustomer.ExpirationMonth))
                            strSQLFields = strSQLFields & ",ExpirationMonth"
                            strSQLValues = strSQLValues & ",@ExpirationMonth"
                        End If

                        If oCustomer.ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(oCustomer.ExpirationYear))
                            strSQLFields = strSQLFields & ",ExpirationYear"
                            strSQLValues = strSQLValues & ",@ExpirationYear"
                        End If

                        If oCustomer.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", oCustomer.NameOnCard)
                            strSQLFields = strSQLFields & ",NameOnCard"
                            strSQLValues = strSQLValues & ",@NameOnCard"
                        End If

                        If oCustomer.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", oCustomer.CreditCardAddress)
                            strSQLFields = strSQLFields & ",CreditCardAddress"
                            strSQLValues = strSQLValues & ",@CreditCardAddress"
                        End If

                        If oCustomer.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", oCustomer.CreditCardPostalCode)
                            strSQLFields = strSQLFields & ",CreditCardPostalCode"
                            strSQLValues = strSQLValues & ",@CreditCardPostalCode"
                        End If

                        ' JobStatus is left out when empty here, while the UPDATE branch writes
                        ' NULL for it.
                        If oCustomer.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", oCustomer.JobStatus)
                            strSQLFields = strSQLFields & ",JobStatus"
                            strSQLValues = strSQLValues & ",@JobStatus"
                        End If

                        ' The job dates use current-culture parsing, like the other dates. An
                        ' unreadable one stops the insert for the whole customer.
                        If oCustomer.JobStartDate <> "" Then
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(oCustomer.JobStartDate))
                            strSQLFields = strSQLFields & ",JobStartDate"
                            strSQLValues = strSQLValues & ",@JobStartDate"
                        End If

                        If oCustomer.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(oCustomer.JobProjectedEndDate))
                            strSQLFields = strSQLFields & ",JobProjectedEndDate"
                            strSQLValues = strSQLValues & ",@JobProjectedEndDate"
                        End If

                        If oCustomer.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(oCustomer.JobEndDate))
                            strSQLFields = strSQLFields & ",JobEndDate"
                            strSQLValues = strSQLValues & ",@JobEndDate"
                        End If

                        If oCustomer.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", oCustomer.JobDesc)
                            strSQLFields = strSQLFields & ",JobDesc"
                            strSQLValues = strSQLValues & ",@JobDesc"
                        End If

                        If oCustomer.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", oCustomer.JobTypeRef_ListID)
                            strSQLFields = strSQLFields & ",JobTypeRef_ListID"
                            strSQLValues = strSQLValues & ",@JobTypeRef_ListID"
                        End If

                        If oCustomer.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", oCustomer.JobTypeRef_FullName)
                            strSQLFields = strSQLFields & ",JobTypeRef_FullName"
                            strSQLValues = strSQLValues & ",@JobTypeRef_FullName"
                        End If

                        ' The customer's Notes column is listed only when present. The separate
                        ' note rows are written later by the notes pass.
                        If oCustomer.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", oCustomer.Notes)
                            strSQLFields = strSQLFields & ",Notes"
                            strSQLValues = strSQLValues & ",@Notes"
                        End If

                        If oCustomer.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", oCustomer.PriceLevelRef_ListID)
                            strSQLFields = strSQLFields & ",PriceLevelRef_ListID"
                            strSQLValues = strSQLValues & ",@PriceLevelRef_ListID"
                        End If

                        If oCustomer.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", oCustomer.PriceLevelRef_FullName)
                            strSQLFields = strSQLFields & ",PriceLevelRef_FullName"
                            strSQLValues = strSQLValues & ",@PriceLevelRef_FullName"
                        End If

                        If oCustomer.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oCustomer.ExternalGUID)
                            strSQLFields = strSQLFields & ",ExternalGUID"
                            strSQLValues = strSQLValues & ",@ExternalGUID"
                        End If

                        If oCustomer.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", oCustomer.TaxRegistrationNumber)
                            strSQLFields = strSQLFields & ",TaxRegistrationNumber"
                            strSQLValues = strSQLValues & ",@TaxRegistrationNumber"
                        End If

                        If oCustomer.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oCustomer.CurrencyRef_ListID)
                            strSQLFields = strSQLFields & ",CurrencyRef_ListID"
                            strSQLValues = strSQLValues & ",@CurrencyRef_ListID"
                        End If

                        If oCustomer.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oCustomer.CurrencyRef_FullName)
                            strSQLFields = strSQLFields & ",CurrencyRef_FullName"
                            strSQLValues = strSQLValues & ",@CurrencyRef_FullName"
                        End If

                        If oCustomer.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", oCustomer.DeliveryMethod)
                            strSQLFields = strSQLFields & ",DeliveryMethod"
                            strSQLValues = strSQLValues & ",@DeliveryMethod"
                        End If

                        If oCustomer.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", oCustomer.JobTitle)
                            strSQLFields = strSQLFields & ",JobTitle"
                            strSQLValues = strSQLValues & ",@JobTitle"
                        End If

                        ' Cc and PreferredDeliveryMethod are text columns listed only when
                        ' present, like the other optional columns in this statement.
                        If oCustomer.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", oCustomer.Cc)
                            strSQLFields = strSQLFields & ",Cc"
                            strSQLValues = strSQLValues & ",@Cc"
                        End If

                        If oCustomer.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", oCustomer.PreferredDeliveryMethod)
                            strSQLFields = strSQLFields & ",PreferredDeliveryMethod"
                            strSQLValues = strSQLValues & ",@PreferredDeliveryMethod"
                        End If

                        ' The fifteen custom fields differ from the other INSERT columns. They are
                        ' always listed and bound to NULL when empty, so a column default never
                        ' applies to them.
                        If oCustomer.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oCustomer.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField1"
                        strSQLValues = strSQLValues & ",@CustomField1"

                        If oCustomer.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oCustomer.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField2"
                        strSQLValues = strSQLValues & ",@CustomField2"

                        If oCustomer.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oCustomer.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField3"
                        strSQLValues = strSQLValues & ",@CustomField3"

                        If oCustomer.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oCustomer.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField4"
                        strSQLValues = strSQLValues & ",@CustomField4"

                        If oCustomer.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oCustomer.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField5"
                        strSQLValues = strSQLValues & ",@CustomField5"

                        If oCustomer.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oCustomer.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField6"
                        strSQLValues = strSQLValues & ",@CustomField6"

                        If oCustomer.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oCustomer.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField7"
                        strSQLValues = strSQLValues & ",@CustomField7"

                        If oCustomer.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oCustomer.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField8"
                        strSQLValues = strSQLValues & ",@CustomField8"

                        If oCustomer.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oCustomer.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField9"
                        strSQLValues = strSQLValues & ",@CustomField9"

                        If oCustomer.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oCustomer.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField10"
                        strSQLValues = strSQLValues & ",@CustomField10"

                        If oCustomer.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oCustomer.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField11"
                        strSQLValues = strSQLValues & ",@CustomField11"

                        If oCustomer.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oCustomer.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField12"
                        strSQLValues = strSQLValues & ",@CustomField12"

                        If oCustomer.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oCustomer.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField13"
                        strSQLValues = strSQLValues & ",@CustomField13"

                        If oCustomer.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oCustomer.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField14"
                        strSQLValues = strSQLValues & ",@CustomField14"

                        If oCustomer.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oCustomer.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        strSQLFields = strSQLFields & ",CustomField15"
                        strSQLValues = strSQLValues & ",@CustomField15"

                        ' UserData is listed only when present, so a new row carries no UserData
                        ' unless the source supplied it.
                        If oCustomer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oCustomer.UserData)
                            strSQLFields = strSQLFields & ",UserData"
                            strSQLValues = strSQLValues & ",@UserData"
                        End If

                        ' The same LSData rule applies as in the UPDATE branch. Equal times give
                        ' "QBAdded", and an earlier TimeCreated gives "QBUpdated". A TimeModified
                        ' earlier than TimeCreated leaves LSData out, so the column default
                        ' applies. An empty or unreadable time throws, and the customer is not
                        ' inserted.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            If (DateTime.Parse(oCustomer.TimeCreated) = DateTime.Parse(oCustomer.TimeModified)) Then
                                .Parameters.AddWithValue("@LSData", "QBAdded")
                                strSQLFields = strSQLFields & ",LSData"
                                strSQLValues = strSQLValues & ",@LSData"
                            ElseIf (DateTime.Parse(oCustomer.TimeCreated) < DateTime.Parse(oCustomer.TimeModified)) Then
                                .Parameters.AddWithValue("@LSData", "QBUpdated")
                                strSQLFields = strSQLFields & ",LSData"
                                strSQLValues = strSQLValues & ",@LSData"
                            End If
                        End If

                        ' Produces, for example, "INSERT INTO customer ( ListID,Name,CustomField1
                        ' ) VALUES ( @ListID,@Name,@CustomField1 )". Each placeholder must match a
                        ' parameter added above.
                        sql = sql & strSQLFields & " ) VALUES ( " & strSQLValues & " )"
                        ' Attached last, as in the UPDATE branch, once the whole statement text is
                        ' final.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With

                    ' The rows-affected value is not read. Reaching the next statement means the
                    ' server accepted the row; a constraint or conversion error throws instead and
                    ' lands in the Catch.
                    commandSQL.ExecuteNonQuery()
                    ' Counted only after the insert returns. Together with gRowsUpdated it forms
                    ' the first argument of the RecordEvent raised just below.
                    gRowsAdded += 1
                End If
                ' Progress counts only successful writes. After any failure, the last reported
                ' count stays below gtotalRecord.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only after the customer's own row was written, so a customer
                ' that failed adds nothing to them. The child passes below still walk every
                ' customer in the list, including failed ones.
                shipToAddressCnt += oCustomer.shipToAddressRetList.Count
                additionalContactCnt += oCustomer.additionalContactList.Count
                contactsRetCnt += oCustomer.contactsRetList.Count
                additionalNotesRetCnt += oCustomer.additionalNotesRetList.Count

            Catch ex As Exception
                ' sql is logged as it stood when the exception was raised. A failure in the
                ' existence lookup happens before sql is rebuilt for this customer. The logged
                ' text then belongs to the previous customer, or is empty for the first one.
                glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & oCustomer.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                ' The record key argument is empty here, so this error entry carries no ListID.
                ' The ListID appears only in the log line written just above it.
                NewError(TableNameQB, "Populating Sql", ex.Message, "")

            End Try


        Next

        ' Child tables are written only after every customer row has been attempted. Each child
        ' table gets its own full pass over the list, in this order: ship-to, additional contacts,
        ' contacts, notes.
        If gSupportSubTablesPopulate = True Then
            ' First child pass. It walks the whole list again, including customers whose own row
            ' failed above, so their ship-to rows are still replaced.
            For Each oc In _customerList
                ' A customer with an empty ship-to list only has its stored shiptoaddressret rows
                ' deleted.
                If oc.shipToAddressRetList.Count > 0 Then ' We have a list of SubTable Recods in this ShipToAddress, now Add them to SubTable table in the database
                    ' This Try covers one customer's ship-to set: the cancel check, the delete and
                    ' every insert. An exception ends that customer's set only, and the pass moves
                    ' to the next customer.
                    Try
                        ' Cancellation is checked before this customer's rows are deleted. A
                        ' cancel therefore stops between customers and never between the delete
                        ' and the inserts. Exit Sub also skips the remaining child passes.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The delete and the inserts below are not wrapped in a transaction. If an
                        ' insert throws, this customer's old rows are already gone and only the
                        ' rows inserted before the failure remain. The Catch logs the error and
                        ' the pass continues with the next customer.
                        DeleteChildRecordFromDB("shiptoaddressret", oc.ListID)
                        ' Announces which child table is being written. The matching
                        ' ChildTableEvent("") after the row loop closes it, giving listeners a
                        ' start and end pair for each customer with ship-to rows.
                        RaiseEvent ChildTableEvent("ShipToAddress")
                        ' Raised once for each customer with ship-to rows, not once per row.
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")
                        ' Restarts at 1 for each customer. The paired total is shipToAddressCnt.
                        Dim shipToAddressRecordCnt As Int64 = 0
                        For Each obj In oc.shipToAddressRetList
                            ' Counts rows within this customer, starting at 1 for the first row.
                            ' With 3 ship-to rows here and shipToAddressCnt at 10, the events
                            ' report 1, 2 and 3 of 10.
                            shipToAddressRecordCnt += 1
                            ' shipToAddressCnt is the sum over all successfully written
                            ' customers.
                            RaiseEvent ChildRecordEvent(shipToAddressRecordCnt, shipToAddressCnt)
                            ' The shared builders still hold the previous statement's lists, so
                            ' they are cleared before each row is assembled.
                            strSQLFields = ""
                            strSQLValues = ""
                            ' The prefix for this row. Column and value lists are appended after
                            ' all the If blocks below have run.
                            sql = "INSERT INTO shiptoaddressret ( "
                            ' A new command for each row, so the previous ship-to row's parameters
                            ' do not remain on it.
                            commandSQL = New SqlClient.SqlCommand()
                            With commandSQL
                                ' Name is the only ship-to column without a leading comma. The
                                ' column list is well formed only when Name is non-empty.
                                If obj.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", obj.Name)
                                    strSQLFields = strSQLFields & "Name"
                                    strSQLValues = strSQLValues & "@Name"
                                End If

                                ' Address lines are listed only when present. An absent line takes
                                ' the column default in the new row.
                                If obj.Addr1 <> "" Then
                                    .Parameters.AddWithValue("@Addr1", obj.Addr1)
                                    strSQLFields = strSQLFields & ",Addr1"
                                    strSQLValues = strSQLValues & ",@Addr1"
                                End If

                                If obj.Addr2 <> "" Then
                                    .Parameters.AddWithValue("@Addr2", obj.Addr2)
                                    strSQLFields = strSQLFields & ",Addr2"
                                    strSQLValues = strSQLValues & ",@Addr2"
                                End If

                                If obj.Addr3 <> "" Then
                                    .Parameters.AddWithValue("@Addr3", obj.Addr3)
                                    strSQLFields = strSQLFields & ",Addr3"
                                    strSQLValues = strSQLValues & ",@Addr3"
                                End If

                                If obj.Addr4 <> "" Then
                                    .Parameters.AddWithValue("@Addr4", obj.Addr4)
                                    strSQLFields = strSQLFields & ",Addr4"
                                    strSQLValues = strSQLValues & ",@Addr4"
                                End If

                                If obj.Addr5 <> "" Then
                                    .Parameters.AddWithValue("@Addr5", obj.Addr5)
                                    strSQLFields = strSQLFields & ",Addr5"
                                    strSQLValues = strSQLValues & ",@Addr5"
                                End If

                                If obj.City <> "" Then
                                    .Parameters.AddWithValue("@City", obj.City)
                                    strSQLFields = strSQLFields & ",City"
                                    strSQLValues = strSQLValues & ",@City"
                                End If

                                If obj.State <> "" Then
                                    .Parameters.AddWithValue("@State", obj.State)
                                    strSQLFields = strSQLFields & ",State"
                                    strSQLValues = strSQLValues & ",@State"
                                End If

                                If obj.PostalCode <> "" Then
                                    .Parameters.AddWithValue("@PostalCode", obj.PostalCode)
                                    strSQLFields = strSQLFields & ",PostalCode"
                                    strSQLValues = strSQLValues & ",@PostalCode"
                                End If

                                If obj.Country <> "" Then
                                    .Parameters.AddWithValue("@Country", obj.Country)
                                    strSQLFields = strSQLFields & ",Country"
                                    strSQLValues = strSQLValues & ",@Country"
                                End If

                                ' This is the ship-to row's own note, not the customer's Notes
                                ' column.
                                If obj.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", obj.Notes)
                                    strSQLFields = strSQLFields & ",Notes"
                                    strSQLValues = strSQLValues & ",@Notes"
                                End If

                                ' DefaultShipTo uses Convert.ToBoolean, so only "True" or "False"
                                ' in any case is accepted. Anything else stops this customer's
                                ' remaining ship-to rows.
                                If obj.DefaultShipTo <> "" Then
                                    .Parameters.AddWithValue("@DefaultShipTo", Convert.ToBoolean(obj.DefaultShipTo))
                                    strSQLFields = strSQLFields & ",DefaultShipTo"
                                    strSQLValues = strSQLValues & ",@DefaultShipTo"
                                End If

                                ' PARENT_IDKEY is taken from the child object as it stands.
                                ' oc.ListID is used for the delete above but is not written into
                                ' the row here.
                                If obj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", obj.PARENT_IDKEY)
                                    strSQLFields = strSQLFields & ",PARENT_IDKEY"
                                    strSQLValues = strSQLValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks an absent sequence number, and the column is then left
                                ' out. Any other value is sent as its decimal text; 3 becomes "3".
                                If obj.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", obj.SeqNum.ToString)
                                    strSQLFields = strSQLFields & ",SeqNum"
                                    strSQLValues = strSQLValues & ",@SeqNum"
                                End If

                                ' Example: a row with Name, City and SeqNum 2 gives "INSERT INTO
                                ' shiptoaddressret ( Name,City,SeqNum ) VALUES (
                                ' @Name,@City,@SeqNum )", with @SeqNum bound as the text "2".
                                sql = sql & strSQLFields & " ) VALUES ( " & strSQLValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With

                            ' Each row is sent by itself, so a customer with n ship-to rows costs
                            ' one delete and n separate inserts.
                            commandSQL.ExecuteNonQuery()
                        Next
                        ' Raised only when every row for this customer was written. A failure
                        ' jumps to the Catch and skips it.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & oc.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try
                Else
                    ' This delete sits outside any Try. An exception from it leaves
                    ' SQLServerPopulate altogether, and the later passes do not run. No cancel
                    ' check is made on this path.
                    DeleteChildRecordFromDB("shiptoaddressret", oc.ListID)
                End If
            Next

            ' Second pass: the additional contacts held directly on each customer. The contacts
            ' pass that follows writes to the same additionalcontactret table for each contact.
            For Each oc In _customerList
                ' A customer whose additionalContactList is empty only has its stored rows in
                ' additionalcontactret deleted.
                If oc.additionalContactList.Count > 0 Then ' We have a list of SubTable Recods in this AdditionalContactRef, now Add them to SubTable table in the database
                    ' Same scope as in the ship-to pass: one Try per customer, covering the cancel
                    ' check, the delete and the inserts.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Deletes by the customer's ListID. The contacts pass below deletes from
                        ' the same table by each contact's ListID.
                        DeleteChildRecordFromDB("additionalcontactret", oc.ListID)
                        ' Raised once for each customer whose own additional contact list is not
                        ' empty.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        Dim additionalContactRecordCnt As Int64 = 0
                        For Each obj In oc.additionalContactList
                            ' Per-customer counter starting at 1, paired with additionalContactCnt
                            ' as the total.
                            additionalContactRecordCnt += 1
                            ' additionalContactCnt follows the same rule as the ship-to total.
                            RaiseEvent ChildRecordEvent(additionalContactRecordCnt, additionalContactCnt)
                            strSQLFields = ""
                            strSQLValues = ""
                            ' The delete paths in the other part of this class clear
                            ' additionalcontactret under the customer's ListID and under each
                            ' contact's ListID, the same two keys this pass and the contacts pass
                            ' delete by.
                            sql = "INSERT INTO additionalcontactret ( "
                            commandSQL = New SqlClient.SqlCommand()
                            With commandSQL
                                .Parameters.Clear()
                                ' ContactName is the only column here without a leading comma. The
                                ' column list is well formed only when ContactName is non-empty.
                                If obj.ContactName <> "" Then
                                    .Parameters.AddWithValue("@ContactName", obj.ContactName)
                                    strSQLFields = strSQLFields & "ContactName"
                                    strSQLValues = strSQLValues & "@ContactName"
                                End If

                                ' ContactValue is optional and is left out of the row when empty.
                                If obj.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", obj.ContactValue)
                                    strSQLFields = strSQLFields & ",ContactValue"
                                    strSQLValues = strSQLValues & ",@ContactValue"
                                End If

                                ' PARENT_IDKEY is copied from the child object, as in the ship-to
                                ' pass. The customer's ListID is used only for the delete above.
                                If obj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", obj.PARENT_IDKEY)
                                    strSQLFields = strSQLFields & ",PARENT_IDKEY"
                                    strSQLValues = strSQLValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out. Any other value is sent as text, so 4 is
                                ' bound as "4".
                                If obj.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", obj.SeqNum.ToString)
                                    strSQLFields = strSQLFields & ",SeqNum"
                                    strSQLValues = strSQLValues & ",@SeqNum"
                                End If

                                ' Example: ContactName and ContactValue present, PARENT_IDKEY
                                ' empty, SeqNum -1 gives "INSERT INTO additionalcontactret (
                                ' ContactName,ContactValue ) VALUES ( @ContactName,@ContactValue
                                ' )".
                                sql = sql & strSQLFields & " ) VALUES ( " & strSQLValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With

                            ' Sent one row at a time. A failure here skips the rest of this
                            ' customer's list, while rows already written stay.
                            commandSQL.ExecuteNonQuery()
                        Next
                        ' Closes the table announcement for this customer. It is not raised when
                        ' an insert failed, because the exception jumps past it.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' Logs the customer's ListID with the last INSERT text, which for a failed
                        ' row is the statement that failed.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & oc.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try
                Else
                    ' Like the ship-to Else, this delete sits outside any Try, so an exception
                    ' from it ends the method.
                    DeleteChildRecordFromDB("additionalcontactret", oc.ListID)
                End If
            Next

            ' Third pass: contacts, each followed by that contact's own additional contacts.
            For Each oc In _customerList
                ' A customer with no contacts only has its stored contactsret rows deleted.
                If oc.contactsRetList.Count > 0 Then ' We have a list of SubTable Recods in this ContactsRet, now Add them to SubTable table in the database
                    ' One Try covers the contacts and all their nested additional contacts, so a
                    ' failure in any nested row also ends this customer's contact set.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Replaces the customer's contacts. Cancellation is checked only before
                        ' this delete, not between contacts.
                        DeleteChildRecordFromDB("contactsret", oc.ListID)
                        ' Raised once per customer with contacts. The nested additional contact
                        ' inserts raise no table event of their own.
                        RaiseEvent ChildTableEvent("ContactsRet")
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        Dim contactsRetRecordCnt As Int64 = 0
                        For Each obj In oc.contactsRetList
                            ' Counts contact rows only. The nested additional contacts written
                            ' after each contact do not move it.
                            contactsRetRecordCnt += 1
                            ' contactsRetCnt follows the same rule as the other totals.
                            RaiseEvent ChildRecordEvent(contactsRetRecordCnt, contactsRetCnt)
                            strSQLFields = ""
                            strSQLValues = ""
                            sql = "INSERT INTO contactsret ( "
                            commandSQL = New SqlClient.SqlCommand()
                            With commandSQL
                                ' ListID is the only contact column without a leading comma. The
                                ' column list is well formed only when ListID is non-empty.
                                If obj.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", obj.ListID)
                                    strSQLFields = strSQLFields & "ListID"
                                    strSQLValues = strSQLValues & "@ListID"
                                End If

                                ' Contact times use Convert.ToDateTime with the current culture.
                                ' An unreadable value stops the rest of this customer's contacts.
                                If obj.TimeCreated <> "" Then
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(obj.TimeCreated))
                                    strSQLFields = strSQLFields & ",TimeCreated"
                                    strSQLValues = strSQLValues & ",@TimeCreated"
                                End If

                                If obj.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(obj.TimeModified))
                                    strSQLFields = strSQLFields & ",TimeModified"
                                    strSQLValues = strSQLValues & ",@TimeModified"
                                End If

                                ' The contact's EditSequence is stored as text, like the
                                ' customer's.
                                If obj.EditSequence <> "" Then
                                    .Parameters.AddWithValue("@EditSequence", obj.EditSequence)
                                    strSQLFields = strSQLFields & ",EditSequence"
                                    strSQLValues = strSQLValues & ",@EditSequence"
                                End If

                                ' Contact, Salutation, the name parts and JobTitle are each listed
                                ' only when present, so a new contact row takes column defaults
                                ' for the rest.
                                If obj.Contact <> "" Then
                                    .Parameters.AddWithValue("@Contact", obj.Contact)
                                    strSQLFields = strSQLFields & ",Contact"
                                    strSQLValues = strSQLValues & ",@Contact"
                                End If

                                If obj.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", obj.Salutation)
                                    strSQLFields = strSQLFields & ",Salutation"
                                    strSQLValues = strSQLValues & ",@Salutation"
                                End If

                                If obj.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", obj.FirstName)
                                    strSQLFields = strSQLFields & ",FirstName"
                                    strSQLValues = strSQLValues & ",@FirstName"
                                End If

                                If obj.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", obj.MiddleName)
                                    strSQLFields = strSQLFields & ",MiddleName"
                                    strSQLValues = strSQLValues & ",@MiddleName"
                                End If

                                If obj.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", obj.LastName)
                                    strSQLFields = strSQLFields & ",LastName"
                                    strSQLValues = strSQLValues & ",@LastName"
                                End If

                                If obj.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", obj.JobTitle)
                                    strSQLFields = strSQLFields & ",JobTitle"
                                    strSQLValues = strSQLValues & ",@JobTitle"
                                End If

                                ' PARENT_IDKEY is copied from the contact object. The customer's
                                ' ListID is used only for the delete before the loop.
                                If obj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", obj.PARENT_IDKEY)
                                    strSQLFields = strSQLFields & ",PARENT_IDKEY"
                                    strSQLValues = strSQLValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out. Other values go as text, so 1 is bound as
                                ' "1".
                                If obj.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", obj.SeqNum.ToString)
                                    strSQLFields = strSQLFields & ",SeqNum"
                                    strSQLValues = strSQLValues & ",@SeqNum"
                                End If

                                ' Text for the contact row. The nested inserts below overwrite
                                ' sql, so after a nested failure the log shows the nested
                                ' statement, not this one.
                                sql = sql & strSQLFields & " ) VALUES ( " & strSQLValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With

                            ' A failure in this insert, or in a nested additional contact insert,
                            ' skips the rest of this customer's contacts. Rows written before the
                            ' failure stay.
                            commandSQL.ExecuteNonQuery()
                            ' After each contact row is written, that contact's own additional
                            ' contacts are replaced in additionalcontactret. The delete here uses
                            ' the contact's ListID, not the customer's. It runs for every contact,
                            ' including one whose additionalContactList is empty, so such a
                            ' contact's stored rows are removed and nothing is written back. The
                            ' nested inserts raise no progress events and have no cancellation
                            ' check.
                            DeleteChildRecordFromDB("additionalcontactret", obj.ListID)
                            ' The nested loop reuses commandSQL, sql and both builders. Each
                            ' nested row resets them before use, and the outer loop resets them
                            ' again for its next contact, so nothing from one statement reaches
                            ' another.
                            For Each o In obj.additionalContactList
                                strSQLFields = ""
                                strSQLValues = ""
                                sql = "INSERT INTO additionalcontactret ( "
                                ' A new command for each nested row, replacing the contact's
                                ' command, which has already run.
                                commandSQL = New SqlClient.SqlCommand()
                                With commandSQL
                                    ' ContactName leads without a comma, so the nested INSERT
                                    ' needs a non-empty ContactName.
                                    If o.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", o.ContactName)
                                        strSQLFields = strSQLFields & "ContactName"
                                        strSQLValues = strSQLValues & "@ContactName"
                                    End If

                                    ' ContactValue is left out when empty, as in the
                                    ' customer-level pass.
                                    If o.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", o.ContactValue)
                                        strSQLFields = strSQLFields & ",ContactValue"
                                        strSQLValues = strSQLValues & ",@ContactValue"
                                    End If

                                    ' PARENT_IDKEY comes from the nested object as it stands, as
                                    ' in every other child insert in this method.
                                    If o.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", o.PARENT_IDKEY)
                                        strSQLFields = strSQLFields & ",PARENT_IDKEY"
                                        strSQLValues = strSQLValues & ",@PARENT_IDKEY"
                                    End If

                                    If o.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", o.SeqNum.ToString)
                                        strSQLFields = strSQLFields & ",SeqNum"
                                        strSQLValues = strSQLValues & ",@SeqNum"
                                    End If

                                    ' Same shape as the customer-level statement; only the rows
                                    ' come from the contact's own list.
                                    sql = sql & strSQLFields & " ) VALUES ( " & strSQLValues & " )"
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With

                                ' Each nested row is sent separately, after the contact row it
                                ' belongs to has been written.
                                commandSQL.ExecuteNonQuery()
                            Next
                        Next
                        ' Raised only after every contact and every nested row for this customer
                        ' was written.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The logged sql may be a contact insert or a nested additional contact
                        ' insert, whichever was assembled last.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & oc.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try
                Else
                    ' Only contactsret rows keyed by the customer are deleted on this path. Like
                    ' the other Else deletes, it sits outside any Try.
                    DeleteChildRecordFromDB("contactsret", oc.ListID)
                End If
            Next

            ' Fourth pass: notes. A customer with no notes only has its stored notes deleted.
            For Each oc In _customerList
                If oc.additionalNotesRetList.Count > 0 Then ' We have a list of SubTable Recods in this AdditionalNotesRet, now Add them to SubTable table in the database
                    ' One Try per customer, covering the cancel check, the delete and every note
                    ' insert.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Replaces the customer's notes. The delete and the inserts are not in a
                        ' transaction, so a failed insert leaves only the notes written before it.
                        DeleteChildRecordFromDB("additionalnotesret", oc.ListID)
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        ' Per-customer counter starting at 1, paired with additionalNotesRetCnt.
                        Dim additionalNotesRetRecordCnt As Int64 = 0
                        For Each obj In oc.additionalNotesRetList
                            additionalNotesRetRecordCnt += 1
                            ' additionalNotesRetCnt is the full sum over the list.
                            RaiseEvent ChildRecordEvent(additionalNotesRetRecordCnt, additionalNotesRetCnt)
                            strSQLFields = ""
                            strSQLValues = ""
                            sql = "INSERT INTO additionalnotesret ( "
                            commandSQL = New SqlClient.SqlCommand()
                            With commandSQL
                                .Parameters.Clear()
                                If obj.NoteID <> "" Then
                                    ' NoteID is parsed with Int32.Parse and is the only column
                                    ' without a leading comma. A note with an empty NoteID leaves
                                    ' a leading comma in the column list, and non-numeric text
                                    ' throws.
                                    .Parameters.AddWithValue("@NoteID", Int32.Parse(obj.NoteID))
                                    strSQLFields = strSQLFields & "NoteID"
                                    strSQLValues = strSQLValues & "@NoteID"
                                End If

                                If obj.DateNote <> "" Then
                                    ' DateNote follows the current culture. Unreadable text stops
                                    ' this customer's remaining notes.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(obj.DateNote))
                                    strSQLFields = strSQLFields & ",DateNote"
                                    strSQLValues = strSQLValues & ",@DateNote"
                                End If

                                ' The note text itself, listed only when present.
                                If obj.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", obj.Notes)
                                    strSQLFields = strSQLFields & ",Notes"
                                    strSQLValues = strSQLValues & ",@Notes"
                                End If

                                ' PARENT_IDKEY comes from the note object, not from the customer's
                                ' ListID.
                                If obj.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", obj.PARENT_IDKEY)
                                    strSQLFields = strSQLFields & ",PARENT_IDKEY"
                                    strSQLValues = strSQLValues & ",@PARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out. Other values are sent as text, for example
                                ' 7 as "7".
                                If obj.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", obj.SeqNum.ToString)
                                    strSQLFields = strSQLFields & ",SeqNum"
                                    strSQLValues = strSQLValues & ",@SeqNum"
                                End If

                                ' Example: NoteID "5" with Notes present and nothing else gives
                                ' "INSERT INTO additionalnotesret ( NoteID,Notes ) VALUES (
                                ' @NoteID,@Notes )", with @NoteID bound as the integer 5.
                                sql = sql & strSQLFields & " ) VALUES ( " & strSQLValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With

                            ' Each note is sent by itself. A failure skips the rest of this
                            ' customer's notes, while notes already written stay.
                            commandSQL.ExecuteNonQuery()
                        Next
                        ' Closes the notes announcement for this customer. It is skipped when an
                        ' insert failed.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' sql holds the last INSERT assembled for this customer. A failure in the
                        ' delete happens before any INSERT is assembled, so the logged text then
                        ' belongs to the previous customer or pass.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & oc.ListID & ". " & sql & " " & ex.Message, gMyName, False)
                        ' As in the other passes, no record key is passed to NewError. The ListID
                        ' appears only in the log line.
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try
                Else
                    ' Deletes the stored notes of a customer with an empty list. Like the other
                    ' Else deletes, it sits outside any Try and is not preceded by a cancel check.
                    DeleteChildRecordFromDB("additionalnotesret", oc.ListID)
                End If
            Next

        End If
    End Sub

#End Region

End Class
