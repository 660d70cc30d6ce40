Imports MySql.Data.MySqlClient
Imports System.Data.OleDb

Imports Oracle.ManagedDataAccess.Client
Imports System.Globalization.CultureInfo

Partial Public Class Vendors
    ''' <summary>
    ''' Writes each vendor in _vendorList to the vendor table, updating the row when its ListID is
    ''' already present and inserting it otherwise. When gSupportSubTablesPopulate is set, it then
    ''' replaces each vendor's rows in additionalcontactret, contactsret, additionalnotesret and
    ''' prefillaccountret. Each vendor and each child batch has its own Try, so one failure is
    ''' logged through glog and NewError and the rest continue. Statements are sent one at a time on
    ''' oConnMySQL, which must already be open.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _vendorList As List(Of Vendor))
        ' Text of the existence query. It is kept apart from sSQLCmdMySQL, which is the string
        ' every Catch in this method writes to the log.
        Dim sSQLCmd1 As String = ""

        ' Holds the result of the existence lookup. It is declared once for the whole method, not
        ' per vendor.
        Dim i As Object = 0

        ' Holds placeholders only, such as "@ListID,@Name". The actual values travel in the
        ' command's Parameters collection and are never placed in this string.
        Dim fieldValues As String = ""
        ' Column names go into the SQL text unquoted and exactly as written in the code, so each
        ' name appended to this list must match a column of the target table.
        Dim fieldNames As String = ""
        ' Holds the statement being built and, after a failure, the last one built. It is
        ' reassigned for the vendor row and for each child row, so it never carries text from one
        ' statement into the next.
        Dim sSQLCmdMySQL As String = ""

        ' Running sums of child-list sizes, filled during the main pass and used as the totals for
        ' ChildRecordEvent.
        Dim totalAddConList As Long = 0
        ' Grows by the AdditionalNotesRetList size of each vendor written in the main pass. The
        ' notes pass, which runs third, uses it as the total in its ChildRecordEvent calls.
        Dim totalAddNotesList As Long = 0
        ' Sums contactsRetList sizes only. The nested additional contacts of those contacts are
        ' not added, which matches the contact pass, where progress is raised per contact and not
        ' per nested entry.
        Dim totalConRetList As Long = 0
        ' Total for the prefill-account pass, which is the last child pass to run.
        Dim totalpref_accountList As Long = 0

        'Loop through the list
        For Each ven As Vendor In _vendorList

            ' Every step for one vendor, from the cancel check to the child-total sums, sits
            ' inside this Try. A failure at any step skips the rest of that vendor, including its
            ' RecordEvent and its share of the child totals.
            Try
                ' Checked once per vendor before any SQL is sent for it. Cancelling here leaves
                ' earlier vendors written and skips all the child-table passes.
                If gCancel = True Then
                    ' Listeners get CancelEvent before the method returns. gRowsAdded and
                    ' gRowsUpdated keep the counts for the vendors already written, so a caller
                    ' can still read how far the run got.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' Reset per vendor so the error log in the Catch never shows a statement left from
                ' the previous vendor. A failure in the existence lookup logs an empty statement.
                sSQLCmdMySQL = ""

                ' Raised once per vendor with the same text, so 50 vendors produce 50 identical
                ' status messages. The running count reaches listeners through RecordEvent further
                ' down.
                RaiseEvent StatusEvent("Sending to database: Vendor")

                'See how many rows exists for this ListID
                If gSupportUserDataField Or (gAppendData = "") Or (gTableHasRecords = True) Then
                    ' Only whether the count is above zero matters; no row data is fetched.
                    sSQLCmd1 = "SELECT COUNT(*) FROM vendor WHERE ListID = @ListID"
                    ' A new command on the shared oConnMySQL replaces whatever commandMySQL held.
                    ' ListID goes in as a parameter value, not as part of the SQL text, so a
                    ' ListID that contains quotes needs no escaping.
                    commandMySQL = New MySqlCommand(sSQLCmd1, oConnMySQL)
                    ' AddWithValue takes the MySQL parameter type from the .NET value, which here
                    ' is the String ven.ListID.
                    commandMySQL.Parameters.AddWithValue("@ListID", ven.ListID)
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a number
                    ' even when nothing matches: 0 for a ListID not yet in the table, 1 or more
                    ' for one that is.
                    i = commandMySQL.ExecuteScalar
                End If

                ' i is declared As Object, so this comparison is late-bound. It accepts both the
                ' Integer 0 that i starts as and the Int64 that COUNT(*) comes back as. A count of
                ' one or more sends the vendor down the UPDATE path, and 0 sends it down the
                ' INSERT path. When the lookup above is skipped, no query is made for this vendor,
                ' and the branch goes on whatever value i already holds.
                If i > 0 Then
                    'The record exists in the database so we need to do an update

                    sSQLCmdMySQL = "UPDATE vendor Set "

                    ' Each write gets its own command object, so no parameter from the COUNT query
                    ' carries over into the UPDATE.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET entry written without a leading comma, and
                        ' every later entry starts with one. So TimeCreated has to stay the first
                        ' column appended here. For a vendor with TimeCreated and Name set, the
                        ' text grows as "UPDATE vendor Set TimeCreated
                        ' =@TimeCreated,...,Name=@Name".
                        If ven.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the same text
                            ' can give different dates under different regional settings. Text it
                            ' cannot parse throws FormatException, and the Catch below then logs
                            ' the vendor and moves on without writing it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ven.TimeCreated))
                            ' The value is bound as a DateTime parameter. The text that reaches
                            ' the server therefore carries no date format that the server would
                            ' have to parse.
                            sSQLCmdMySQL = sSQLCmdMySQL & "TimeCreated =@TimeCreated"
                        End If
                        If ven.TimeModified <> "" Then
                            ' Parsed with the same current-culture rules as TimeCreated. When
                            ' TimeCreated is empty, this is the first entry, and its leading comma
                            ' lands straight after "Set ".
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ven.TimeModified))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence and Name are add-only too: an empty value keeps what is
                        ' stored.
                        If ven.EditSequence <> "" Then
                            ' EditSequence is stored as the exact text given, with no conversion.
                            .Parameters.AddWithValue("@EditSequence", ven.EditSequence)
                            sSQLCmdMySQL = sSQLCmdMySQL & ",EditSequence=@EditSequence"
                        End If

                        If ven.Name <> "" Then
                            .Parameters.AddWithValue("@Name", ven.Name)
                            sSQLCmdMySQL = sSQLCmdMySQL & ",Name=@Name"
                        End If

                        If ven.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False" in any
                            ' letter case, with surrounding spaces allowed. "1", "0" or "yes"
                            ' throw FormatException, and the whole vendor is skipped through the
                            ' Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ven.IsActive))
                            ' Bound as a Boolean parameter. The string "False" stores false; it
                            ' does not leave the column unchanged. Only the empty string leaves
                            ' IsActive out of the SET list.
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsActive=@IsActive"
                        End If

                        ' From here on, two update rules are mixed. Reference, name, address,
                        ' phone, note and custom-field columns are always in the SET list and get
                        ' DBNull when the source is empty, so an emptied value clears the stored
                        ' one. Dates, booleans and amounts are added only when non-empty, so an
                        ' empty value leaves the stored one untouched. Example: a vendor whose fax
                        ' number went to "" gets Fax=NULL, while an empty Balance keeps the old
                        ' balance.
                        If ven.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID and ClassRef_FullName are tested separately. A
                            ' source with only the ListID set therefore writes that ListID and
                            ' NULL for the full name.
                            .Parameters.AddWithValue("@ClassRef_ListID", ven.ClassRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which goes to the server as SQL
                            ' NULL. That is how an emptied source value clears the stored one on
                            ' update.
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        ' The append sits outside the If. That is what keeps the column in the SET
                        ' list on both branches, with either the value or DBNull bound to it.
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ClassRef_ListID=@ClassRef_ListID"

                        If ven.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", ven.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ClassRef_FullName=@ClassRef_FullName"

                        If ven.IsTaxAgency <> "" Then
                            ' Accepts the same spellings as IsActive. An empty IsTaxAgency leaves
                            ' the stored flag as it is, while "false" in any letter case stores
                            ' false.
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(ven.IsTaxAgency))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsTaxAgency=@IsTaxAgency"
                        End If

                        If ven.CompanyName <> "" Then
                            ' Example: a vendor whose company name was removed in the source gets
                            ' CompanyName=NULL, so the old name does not stay in the table.
                            .Parameters.AddWithValue("@CompanyName", ven.CompanyName)
                        Else

                            .Parameters.AddWithValue("@CompanyName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CompanyName=@CompanyName"
                        If ven.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", ven.Salutation)
                        Else

                            .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Salutation=@Salutation"
                        If ven.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", ven.FirstName)
                        Else

                            .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",FirstName=@FirstName"
                        If ven.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", ven.MiddleName)
                        Else

                            .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",MiddleName=@MiddleName"
                        If ven.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", ven.LastName)
                        Else

                            .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",LastName=@LastName"
                        If ven.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", ven.JobTitle)
                        Else

                            .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",JobTitle=@JobTitle"
                        ' Every vendor address line, city, state, postal code, country and note is
                        ' written on each update. An address that shrank from three lines to two
                        ' gets VendorAddress_Addr3=NULL, so no stale third line remains.
                        If ven.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", ven.VendorAddress_Addr1)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        If ven.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", ven.VendorAddress_Addr2)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        If ven.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", ven.VendorAddress_Addr3)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        ' For a String, > "" is true exactly when the value is non-empty, and
                        ' Nothing compares equal to "". So this test behaves like the <> tests
                        ' around it.
                        If ven.VendorAddress_Addr4 > "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", ven.VendorAddress_Addr4)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        If ven.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", ven.VendorAddress_Addr5)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        If ven.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", ven.VendorAddress_City)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_City=@VendorAddress_City"
                        If ven.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", ven.VendorAddress_State)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_State=@VendorAddress_State"
                        If ven.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", ven.VendorAddress_PostalCode)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        If ven.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", ven.VendorAddress_Country)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Country=@VendorAddress_Country"
                        ' The address note is cleared in the same way. It is a separate column
                        ' from Notes further down, and neither one affects the other.
                        If ven.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", ven.VendorAddress_Note)
                        Else

                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorAddress_Note=@VendorAddress_Note"
                        'ship add
                        If ven.ShipAddress_Addr1 <> "" Then
                            ' The ship address is set apart from the vendor address. Clearing
                            ' every ship line in the source writes ten NULLs here and leaves the
                            ' VendorAddress columns as the source gives them.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", ven.ShipAddress_Addr1)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If ven.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", ven.ShipAddress_Addr2)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If ven.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", ven.ShipAddress_Addr3)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If ven.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", ven.ShipAddress_Addr4)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If ven.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", ven.ShipAddress_Addr5)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If ven.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", ven.ShipAddress_City)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_City=@ShipAddress_City"
                        If ven.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", ven.ShipAddress_State)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_State=@ShipAddress_State"
                        If ven.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", ven.ShipAddress_PostalCode)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If ven.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", ven.ShipAddress_Country)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Country=@ShipAddress_Country"
                        If ven.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", ven.ShipAddress_Note)
                        Else

                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ShipAddress_Note=@ShipAddress_Note"


                        ' Phone through AltContact each clear on empty. An emptied phone or e-mail
                        ' in the source therefore empties the matching column in the table.
                        If ven.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", ven.Phone)
                        Else

                            .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Phone=@Phone"
                        If ven.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", ven.Mobile)
                        Else

                            .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Mobile=@Mobile"
                        If ven.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", ven.Pager)
                        Else

                            .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Pager=@Pager"
                        If ven.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", ven.AltPhone)
                        Else

                            .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",AltPhone=@AltPhone"
                        If ven.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", ven.Fax)
                        Else

                            .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Fax=@Fax"
                        If ven.Email <> "" Then
                            .Parameters.AddWithValue("@Email", ven.Email)
                        Else

                            .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Email=@Email"
                        If ven.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", ven.Cc)
                        Else

                            .Parameters.AddWithValue("@Cc", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Cc=@Cc"
                        If ven.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", ven.Contact)
                        Else

                            .Parameters.AddWithValue("@Contact", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Contact=@Contact"
                        If ven.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", ven.AltContact)
                        Else

                            .Parameters.AddWithValue("@AltContact", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",AltContact=@AltContact"
                        If ven.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", ven.NameOnCheck)
                        Else

                            .Parameters.AddWithValue("@NameOnCheck", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",NameOnCheck=@NameOnCheck"
                        ' AccountNumber is bound as text, not converted to a number, so leading
                        ' zeros survive: "00123" is stored as "00123".
                        If ven.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", ven.AccountNumber)
                        Else

                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",AccountNumber=@AccountNumber"
                        If ven.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", ven.Notes)
                        Else

                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",Notes=@Notes"
                        ' The vendor type pair follows the same split as the class pair. Either
                        ' half can be set or NULL on its own.
                        If ven.VendorTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", ven.VendorTypeRef_ListID)
                        Else

                            .Parameters.AddWithValue("@VendorTypeRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorTypeRef_ListID=@VendorTypeRef_ListID"
                        If ven.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", ven.VendorTypeRef_FullName)
                        Else

                            .Parameters.AddWithValue("@VendorTypeRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorTypeRef_FullName=@VendorTypeRef_FullName"
                        ' Terms pair. A vendor whose terms were removed in the source gets both
                        ' TermsRef columns set to NULL.
                        If ven.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", ven.TermsRef_ListID)
                        Else

                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TermsRef_ListID=@TermsRef_ListID"
                        If ven.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", ven.TermsRef_FullName)
                        Else

                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TermsRef_FullName=@TermsRef_FullName"
                        If ven.CreditLimit <> "" Then
                            ' Convert.ToDecimal also follows the current culture. "1,234.50" reads
                            ' as 1234.5 under an en-US culture but will not give 1234.5 under one
                            ' that uses a comma as the decimal separator. A parse failure skips
                            ' the whole vendor, not just this column.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(ven.CreditLimit))
                            ' The append is inside the If, so an empty CreditLimit keeps the
                            ' stored limit. Amounts have no NULL branch on update.
                            sSQLCmdMySQL = sSQLCmdMySQL & ",CreditLimit=@CreditLimit"
                        End If
                        If ven.VendorTaxIdent <> "" Then
                            ' VendorTaxIdent is plain text and clears to NULL when empty, unlike
                            ' the numeric and boolean columns around it.
                            .Parameters.AddWithValue("@VendorTaxIdent", ven.VendorTaxIdent)
                        Else

                            .Parameters.AddWithValue("@VendorTaxIdent", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",VendorTaxIdent=@VendorTaxIdent"
                        If ven.IsVendorEligibleFor1099 <> "" Then
                            ' Same Boolean parse again. The word "True" or "False" is needed here,
                            ' so a value of "1" makes the whole vendor go to the Catch.
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(ven.IsVendorEligibleFor1099))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsVendorEligibleFor1099=@IsVendorEligibleFor1099"
                        End If
                        If ven.Balance <> "" Then
                            ' Balance is the one amount parsed with InvariantCulture. The '.' is
                            ' the decimal point and ',' a group separator whatever the machine's
                            ' regional settings, so "1234.50" gives 1234.5 everywhere. CreditLimit
                            ' above follows the current culture instead.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(ven.Balance, InvariantCulture))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",Balance=@Balance"
                        End If
                        If ven.BillingRateRef_ListID <> "" Then
                            ' Billing rate pair. Each half clears to NULL on its own when the
                            ' source value is empty.
                            .Parameters.AddWithValue("@BillingRateRef_ListID", ven.BillingRateRef_ListID)
                        Else

                            .Parameters.AddWithValue("@BillingRateRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        If ven.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", ven.BillingRateRef_FullName)
                        Else

                            .Parameters.AddWithValue("@BillingRateRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        ' ExternalGUID and the SalesTaxCodeRef pair are add-only, unlike the
                        ' neighbouring reference pairs that fall back to DBNull. An update
                        ' therefore never clears them.
                        If ven.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", ven.ExternalGUID)
                            ' ExternalGUID is bound as the text given. No check of its format is
                            ' made here.
                            sSQLCmdMySQL = sSQLCmdMySQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        If ven.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ven.SalesTaxCodeRef_ListID)
                            sSQLCmdMySQL = sSQLCmdMySQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If ven.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ven.SalesTaxCodeRef_FullName)
                            sSQLCmdMySQL = sSQLCmdMySQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If ven.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is parsed with the current culture like the other
                            ' dates. It is add-only, so an empty value keeps the stored date.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(ven.OpenBalanceDate))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",OpenBalanceDate=@OpenBalanceDate"
                        End If
                        If ven.CurrencyRef_ListID <> "" Then
                            ' Currency pair. A source without a currency writes NULL to both
                            ' CurrencyRef columns on update.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", ven.CurrencyRef_ListID)
                        Else

                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If ven.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", ven.CurrencyRef_FullName)
                        Else

                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If ven.SalesTaxCountry <> "" Then
                            ' SalesTaxCountry is text and clears to NULL when empty.
                            .Parameters.AddWithValue("@SalesTaxCountry", ven.SalesTaxCountry)
                        Else

                            .Parameters.AddWithValue("@SalesTaxCountry", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",SalesTaxCountry=@SalesTaxCountry"
                        If ven.IsSalesTaxAgency <> "" Then
                            ' IsSalesTaxAgency follows the same Boolean rules and the same
                            ' add-only rule as the other flags.
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(ven.IsSalesTaxAgency))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsSalesTaxAgency=@IsSalesTaxAgency"
                        End If
                        If ven.SalesTaxReturnRef_ListID <> "" Then
                            ' The sales tax return pair clears on empty. An update can therefore
                            ' blank it while leaving the SalesTaxCodeRef pair untouched.
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", ven.SalesTaxReturnRef_ListID)
                        Else

                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",SalesTaxReturnRef_ListID=@SalesTaxReturnRef_ListID"
                        If ven.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", ven.SalesTaxReturnRef_FullName)
                        Else

                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",SalesTaxReturnRef_FullName=@SalesTaxReturnRef_FullName"
                        If ven.TaxRegistrationNumber <> "" Then
                            ' TaxRegistrationNumber is stored as text, so any letters or
                            ' separators in it are kept.
                            .Parameters.AddWithValue("@TaxRegistrationNumber", ven.TaxRegistrationNumber)
                        Else

                            .Parameters.AddWithValue("@TaxRegistrationNumber", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        If ven.ReportingPeriod <> "" Then
                            ' ReportingPeriod is bound as the raw string. No conversion or check
                            ' of its allowed values is made here.
                            .Parameters.AddWithValue("@ReportingPeriod", ven.ReportingPeriod)
                        Else

                            .Parameters.AddWithValue("@ReportingPeriod", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",ReportingPeriod=@ReportingPeriod"
                        If ven.IsTaxTrackedOnPurchases <> "" Then
                            ' Boolean, add-only. An empty IsTaxTrackedOnPurchases leaves the
                            ' stored flag.
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(ven.IsTaxTrackedOnPurchases))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsTaxTrackedOnPurchases=@IsTaxTrackedOnPurchases"
                        End If
                        If ven.TaxOnPurchasesAccountRef_ListID <> "" Then
                            ' Purchases tax account pair. Both halves clear to NULL when the
                            ' source values are empty.
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", ven.TaxOnPurchasesAccountRef_ListID)
                        Else

                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TaxOnPurchasesAccountRef_ListID=@TaxOnPurchasesAccountRef_ListID"
                        If ven.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", ven.TaxOnPurchasesAccountRef_FullName)
                        Else

                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TaxOnPurchasesAccountRef_FullName=@TaxOnPurchasesAccountRef_FullName"
                        If ven.IsTaxTrackedOnSales <> "" Then
                            ' Boolean, add-only, the same as the purchases flag above.
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(ven.IsTaxTrackedOnSales))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsTaxTrackedOnSales=@IsTaxTrackedOnSales"
                        End If
                        If ven.TaxOnSalesAccountRef_ListID <> "" Then
                            ' Sales tax account pair, with the same clear-on-empty rule as the
                            ' purchases pair.
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", ven.TaxOnSalesAccountRef_ListID)
                        Else

                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TaxOnSalesAccountRef_ListID=@TaxOnSalesAccountRef_ListID"
                        If ven.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", ven.TaxOnSalesAccountRef_FullName)
                        Else

                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",TaxOnSalesAccountRef_FullName=@TaxOnSalesAccountRef_FullName"
                        If ven.IsTaxOnTax <> "" Then
                            ' IsTaxOnTax is the last Boolean in the SET list. It is add-only like
                            ' the others.
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(ven.IsTaxOnTax))
                            sSQLCmdMySQL = sSQLCmdMySQL & ",IsTaxOnTax=@IsTaxOnTax"
                        End If

                        If ven.CustomField1 <> "" Then
                            ' Only the empty string counts as missing. Any other text, including
                            ' the word "Null", is written literally.
                            .Parameters.AddWithValue("@CustomField1", ven.CustomField1)
                        Else

                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' All fifteen custom-field columns appear in every UPDATE this method
                        ' sends, so the target table has to have CustomField1 through
                        ' CustomField15.
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField1=@CustomField1"
                        If ven.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", ven.CustomField2)
                        Else

                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField2=@CustomField2"
                        If ven.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", ven.CustomField3)
                        Else

                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField3=@CustomField3"
                        If ven.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", ven.CustomField4)
                        Else

                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField4=@CustomField4"
                        If ven.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", ven.CustomField5)
                        Else

                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField5=@CustomField5"
                        If ven.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", ven.CustomField6)
                        Else

                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField6=@CustomField6"
                        If ven.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", ven.CustomField7)
                        Else

                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField7=@CustomField7"
                        If ven.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", ven.CustomField8)
                        Else

                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField8=@CustomField8"
                        If ven.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", ven.CustomField9)
                        Else

                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField9=@CustomField9"
                        If ven.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", ven.CustomField10)
                        Else

                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField10=@CustomField10"
                        If ven.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", ven.CustomField11)
                        Else

                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField11=@CustomField11"
                        If ven.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", ven.CustomField12)
                        Else

                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField12=@CustomField12"
                        If ven.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", ven.CustomField13)
                        Else

                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField13=@CustomField13"
                        If ven.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", ven.CustomField14)
                        Else

                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField14=@CustomField14"
                        If ven.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", ven.CustomField15)
                        Else

                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sSQLCmdMySQL = sSQLCmdMySQL & ",CustomField15=@CustomField15"
                        ' UserData is written only when non-empty, so an update never clears it.
                        If ven.UserData <> "" Then
                            ' When this runs through SendResponseToDatabase from ModRecords,
                            ' UserData holds gUserData, which ModRecords sets on the first vendor
                            ' just before the call.
                            .Parameters.AddWithValue("@UserData", ven.UserData)
                            sSQLCmdMySQL = sSQLCmdMySQL & ",UserData=@UserData"
                        End If

                        ' Removes the stray comma left when TimeCreated is empty. Example: with
                        ' TimeCreated empty and TimeModified set, "UPDATE vendor Set
                        ' ,TimeModified=@TimeModified,..." becomes "UPDATE vendor Set
                        ' TimeModified=@TimeModified,...". The match needs exactly one space after
                        ' "Set", which the opening text supplies.
                        sSQLCmdMySQL = sSQLCmdMySQL.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")
                        ' The WHERE clause is appended after every SET entry. New columns must be
                        ' added above this block, not below it.
                        If ven.ListID <> "" Then
                            ' @ListID is added after every SET parameter. Connector/NET matches
                            ' parameters by name, so its place in the collection does not matter.
                            .Parameters.AddWithValue("@ListID", ven.ListID)
                            sSQLCmdMySQL = sSQLCmdMySQL & " WHERE ListID=@ListID"
                        End If

                        ' Connection and text are set last, once the statement string is complete.
                        .Connection = oConnMySQL
                        ' Text is also the default CommandType; here it is set explicitly.
                        .CommandType = Data.CommandType.Text
                        .CommandText = sSQLCmdMySQL

                    End With

                    ' Runs the single UPDATE for this vendor. The affected-row count it returns is
                    ' not read.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposed only after a successful run. The next vendor creates a new command
                    ' in any case.
                    commandMySQL.Dispose()

                    ' Counted only after ExecuteNonQuery returns, so a failed statement never
                    ' raises the count. It counts vendors, not rows affected.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else

                    'Record doesn't exist so do an Insert into the database
                    fieldValues = ""
                    ' Both lists are method-level and reused by every INSERT below, so they are
                    ' cleared before each statement is built.
                    fieldNames = ""
                    ' The column list starts here. fieldNames is appended to it only once it is
                    ' complete.
                    sSQLCmdMySQL = "INSERT INTO vendor ( "

                    ' A new command for the insert. The COUNT command built for this vendor is not
                    ' reused.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        ' ListID is appended first and is the only column without a leading comma.
                        ' fieldNames and fieldValues must grow in step and in the same order.
                        ' Example: a vendor with only ListID and Name set yields "INSERT INTO
                        ' vendor ( ListID,Name ) VALUES ( @ListID,@Name )".
                        If ven.ListID <> "" Then
                            ' ListID is both the key the existence check used and the first column
                            ' of the insert.
                            .Parameters.AddWithValue("@ListID", ven.ListID)
                            fieldNames = fieldNames & "ListID"
                            fieldValues = fieldValues & "@ListID"
                        End If

                        ' Unlike the UPDATE path, an empty source field here is left out of the
                        ' column list entirely. The column then takes its table default rather
                        ' than an explicit NULL.
                        If ven.TimeCreated <> "" Then
                            ' On insert, a date that cannot be parsed throws before
                            ' ExecuteNonQuery runs. No partial row is then written for the vendor,
                            ' and the Catch logs it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ven.TimeCreated))
                            fieldNames = fieldNames & ",TimeCreated"
                            fieldValues = fieldValues & ",@TimeCreated"
                        End If
                        If ven.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ven.TimeModified))
                            fieldNames = fieldNames & ",TimeModified"
                            fieldValues = fieldValues & ",@TimeModified"
                        End If

                        If ven.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", ven.EditSequence)
                            fieldNames = fieldNames & ",EditSequence"
                            fieldValues = fieldValues & ",@EditSequence"
                        End If
                        If ven.Name <> "" Then
                            .Parameters.AddWithValue("@Name", ven.Name)
                            fieldNames = fieldNames & ",Name"
                            fieldValues = fieldValues & ",@Name"
                        End If
                        If ven.IsActive <> "" Then
                            ' Booleans on insert use the same "True"/"False" parse as on update. A
                            ' value of "1" fails here too.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ven.IsActive))
                            fieldNames = fieldNames & ",IsActive"
                            fieldValues = fieldValues & ",@IsActive"
                        End If
                        If ven.ClassRef_ListID <> "" Then
                            ' On insert, the two halves of a reference are independent. A source
                            ' with only ClassRef_FullName gets a row with that name, and
                            ' ClassRef_ListID is left out of the column list.
                            .Parameters.AddWithValue("@ClassRef_ListID", ven.ClassRef_ListID)
                            fieldNames = fieldNames & ",ClassRef_ListID"
                            fieldValues = fieldValues & ",@ClassRef_ListID"
                        End If
                        If ven.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", ven.ClassRef_FullName)
                            fieldNames = fieldNames & ",ClassRef_FullName"
                            fieldValues = fieldValues & ",@ClassRef_FullName"
                        End If
                        If ven.IsTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(ven.IsTaxAgency))
                            fieldNames = fieldNames & ",IsTaxAgency"
                            fieldValues = fieldValues & ",@IsTaxAgency"
                        End If
                        If ven.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", ven.CompanyName)
                            fieldNames = fieldNames & ",CompanyName"
                            fieldValues = fieldValues & ",@CompanyName"
                        End If
                        If ven.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", ven.Salutation)
                            fieldNames = fieldNames & ",Salutation"
                            fieldValues = fieldValues & ",@Salutation"
                        End If
                        If ven.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", ven.FirstName)
                            fieldNames = fieldNames & ",FirstName"
                            fieldValues = fieldValues & ",@FirstName"
                        End If
                        If ven.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", ven.MiddleName)
                            fieldNames = fieldNames & ",MiddleName"
                            fieldValues = fieldValues & ",@MiddleName"
                        End If
                        If ven.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", ven.LastName)
                            fieldNames = fieldNames & ",LastName"
                            fieldValues = fieldValues & ",@LastName"
                        End If
                        If ven.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", ven.JobTitle)
                            fieldNames = fieldNames & ",JobTitle"
                            fieldValues = fieldValues & ",@JobTitle"
                        End If
                        If ven.VendorAddress_Addr1 <> "" Then
                            ' Example: a two-line address lists VendorAddress_Addr1 and
                            ' VendorAddress_Addr2 and none of Addr3 to Addr5.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", ven.VendorAddress_Addr1)
                            fieldNames = fieldNames & ",VendorAddress_Addr1"
                            fieldValues = fieldValues & ",@VendorAddress_Addr1"
                        End If
                        If ven.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", ven.VendorAddress_Addr2)
                            fieldNames = fieldNames & ",VendorAddress_Addr2"
                            fieldValues = fieldValues & ",@VendorAddress_Addr2"
                        End If
                        If ven.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", ven.VendorAddress_Addr3)
                            fieldNames = fieldNames & ",VendorAddress_Addr3"
                            fieldValues = fieldValues & ",@VendorAddress_Addr3"
                        End If
                        If ven.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", ven.VendorAddress_Addr4)
                            fieldNames = fieldNames & ",VendorAddress_Addr4"
                            fieldValues = fieldValues & ",@VendorAddress_Addr4"
                        End If
                        If ven.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", ven.VendorAddress_Addr5)
                            fieldNames = fieldNames & ",VendorAddress_Addr5"
                            fieldValues = fieldValues & ",@VendorAddress_Addr5"
                        End If
                        If ven.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", ven.VendorAddress_City)
                            fieldNames = fieldNames & ",VendorAddress_City"
                            fieldValues = fieldValues & ",@VendorAddress_City"
                        End If
                        If ven.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", ven.VendorAddress_State)
                            fieldNames = fieldNames & ",VendorAddress_State"
                            fieldValues = fieldValues & ",@VendorAddress_State"
                        End If
                        If ven.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", ven.VendorAddress_PostalCode)
                            fieldNames = fieldNames & ",VendorAddress_PostalCode"
                            fieldValues = fieldValues & ",@VendorAddress_PostalCode"
                        End If
                        If ven.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", ven.VendorAddress_Country)
                            fieldNames = fieldNames & ",VendorAddress_Country"
                            fieldValues = fieldValues & ",@VendorAddress_Country"
                        End If
                        If ven.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", ven.VendorAddress_Note)
                            fieldNames = fieldNames & ",VendorAddress_Note"
                            fieldValues = fieldValues & ",@VendorAddress_Note"
                        End If
                        'shipping
                        If ven.ShipAddress_Addr1 <> "" Then
                            ' Ship address lines are listed independently of the vendor address
                            ' lines, each only when non-empty.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", ven.ShipAddress_Addr1)
                            fieldNames = fieldNames & ",ShipAddress_Addr1"
                            fieldValues = fieldValues & ",@ShipAddress_Addr1"
                        End If
                        If ven.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", ven.ShipAddress_Addr2)
                            fieldNames = fieldNames & ",ShipAddress_Addr2"
                            fieldValues = fieldValues & ",@ShipAddress_Addr2"
                        End If
                        If ven.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", ven.ShipAddress_Addr3)
                            fieldNames = fieldNames & ",ShipAddress_Addr3"
                            fieldValues = fieldValues & ",@ShipAddress_Addr3"
                        End If
                        If ven.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", ven.ShipAddress_Addr4)
                            fieldNames = fieldNames & ",ShipAddress_Addr4"
                            fieldValues = fieldValues & ",@ShipAddress_Addr4"
                        End If
                        If ven.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", ven.ShipAddress_Addr5)
                            fieldNames = fieldNames & ",ShipAddress_Addr5"
                            fieldValues = fieldValues & ",@ShipAddress_Addr5"
                        End If
                        If ven.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", ven.ShipAddress_City)
                            fieldNames = fieldNames & ",ShipAddress_City"
                            fieldValues = fieldValues & ",@ShipAddress_City"
                        End If
                        If ven.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", ven.ShipAddress_State)
                            fieldNames = fieldNames & ",ShipAddress_State"
                            fieldValues = fieldValues & ",@ShipAddress_State"
                        End If
                        If ven.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", ven.ShipAddress_PostalCode)
                            fieldNames = fieldNames & ",ShipAddress_PostalCode"
                            fieldValues = fieldValues & ",@ShipAddress_PostalCode"
                        End If
                        If ven.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", ven.ShipAddress_Country)
                            fieldNames = fieldNames & ",ShipAddress_Country"
                            fieldValues = fieldValues & ",@ShipAddress_Country"
                        End If
                        If ven.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", ven.ShipAddress_Note)
                            fieldNames = fieldNames & ",ShipAddress_Note"
                            fieldValues = fieldValues & ",@ShipAddress_Note"
                        End If

                        If ven.Phone <> "" Then
                            ' Phone and the contact columns after it are listed only when
                            ' non-empty, unlike on update, where they are always in the SET list.
                            .Parameters.AddWithValue("@Phone", ven.Phone)
                            fieldNames = fieldNames & ",Phone"
                            fieldValues = fieldValues & ",@Phone"
                        End If

                        If ven.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", ven.Mobile)
                            fieldNames = fieldNames & ",Mobile"
                            fieldValues = fieldValues & ",@Mobile"
                        End If

                        If ven.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", ven.Pager)
                            fieldNames = fieldNames & ",Pager"
                            fieldValues = fieldValues & ",@Pager"
                        End If

                        If ven.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", ven.AltPhone)
                            fieldNames = fieldNames & ",AltPhone"
                            fieldValues = fieldValues & ",@AltPhone"
                        End If

                        If ven.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", ven.Fax)
                            fieldNames = fieldNames & ",Fax"
                            fieldValues = fieldValues & ",@Fax"
                        End If

                        If ven.Email <> "" Then
                            .Parameters.AddWithValue("@Email", ven.Email)
                            fieldNames = fieldNames & ",Email"
                            fieldValues = fieldValues & ",@Email"
                        End If

                        If ven.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", ven.Cc)
                            fieldNames = fieldNames & ",Cc"
                            fieldValues = fieldValues & ",@Cc"
                        End If

                        If ven.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", ven.Contact)
                            fieldNames = fieldNames & ",Contact"
                            fieldValues = fieldValues & ",@Contact"
                        End If

                        If ven.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", ven.AltContact)
                            fieldNames = fieldNames & ",AltContact"
                            fieldValues = fieldValues & ",@AltContact"
                        End If

                        If ven.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", ven.NameOnCheck)
                            fieldNames = fieldNames & ",NameOnCheck"
                            fieldValues = fieldValues & ",@NameOnCheck"
                        End If

                        If ven.AccountNumber <> "" Then
                            ' AccountNumber is bound as text on insert too, so leading zeros
                            ' survive.
                            .Parameters.AddWithValue("@AccountNumber", ven.AccountNumber)
                            fieldNames = fieldNames & ",AccountNumber"
                            fieldValues = fieldValues & ",@AccountNumber"
                        End If

                        If ven.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", ven.Notes)
                            fieldNames = fieldNames & ",Notes"
                            fieldValues = fieldValues & ",@Notes"
                        End If

                        If ven.VendorTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", ven.VendorTypeRef_ListID)
                            fieldNames = fieldNames & ",VendorTypeRef_ListID"
                            fieldValues = fieldValues & ",@VendorTypeRef_ListID"
                        End If
                        If ven.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", ven.VendorTypeRef_FullName)
                            fieldNames = fieldNames & ",VendorTypeRef_FullName"
                            fieldValues = fieldValues & ",@VendorTypeRef_FullName"
                        End If
                        If ven.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", ven.TermsRef_ListID)
                            fieldNames = fieldNames & ",TermsRef_ListID"
                            fieldValues = fieldValues & ",@TermsRef_ListID"
                        End If
                        If ven.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", ven.TermsRef_FullName)
                            fieldNames = fieldNames & ",TermsRef_FullName"
                            fieldValues = fieldValues & ",@TermsRef_FullName"
                        End If
                        If ven.CreditLimit <> "" Then
                            ' CreditLimit on insert is parsed with the current culture, the same
                            ' as on update.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(ven.CreditLimit))
                            fieldNames = fieldNames & ",CreditLimit"
                            fieldValues = fieldValues & ",@CreditLimit"
                        End If
                        If ven.VendorTaxIdent <> "" Then
                            .Parameters.AddWithValue("@VendorTaxIdent", ven.VendorTaxIdent)
                            fieldNames = fieldNames & ",VendorTaxIdent"
                            fieldValues = fieldValues & ",@VendorTaxIdent"
                        End If
                        If ven.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(ven.IsVendorEligibleFor1099))
                            fieldNames = fieldNames & ",IsVendorEligibleFor1099"
                            fieldValues = fieldValues & ",@IsVendorEligibleFor1099"
                        End If
                        If ven.Balance <> "" Then
                            ' Balance on insert uses InvariantCulture as well, so the same source
                            ' text gives the same stored amount on both paths.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(ven.Balance, InvariantCulture))
                            fieldNames = fieldNames & ",Balance"
                            fieldValues = fieldValues & ",@Balance"
                        End If
                        If ven.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", ven.BillingRateRef_ListID)
                            fieldNames = fieldNames & ",BillingRateRef_ListID"
                            fieldValues = fieldValues & ",@BillingRateRef_ListID"
                        End If
                        If ven.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", ven.BillingRateRef_FullName)
                            fieldNames = fieldNames & ",BillingRateRef_FullName"
                            fieldValues = fieldValues & ",@BillingRateRef_FullName"
                        End If
                        If ven.ExternalGUID <> "" Then
                            ' ExternalGUID is listed whenever it is non-empty, the same as on
                            ' update.
                            .Parameters.AddWithValue("@ExternalGUID", ven.ExternalGUID)
                            fieldNames = fieldNames & ",ExternalGUID"
                            fieldValues = fieldValues & ",@ExternalGUID"
                        End If
                        If ven.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ven.SalesTaxCodeRef_ListID)
                            fieldNames = fieldNames & ",SalesTaxCodeRef_ListID"
                            fieldValues = fieldValues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If ven.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ven.SalesTaxCodeRef_FullName)
                            fieldNames = fieldNames & ",SalesTaxCodeRef_FullName"
                            fieldValues = fieldValues & ",@SalesTaxCodeRef_FullName"
                        End If
                        If ven.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate uses the same current-culture parse as the other
                            ' dates. A failure here means no row is written for the vendor.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(ven.OpenBalanceDate))
                            fieldNames = fieldNames & ",OpenBalanceDate"
                            fieldValues = fieldValues & ",@OpenBalanceDate"
                        End If
                        If ven.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", ven.CurrencyRef_ListID)
                            fieldNames = fieldNames & ",CurrencyRef_ListID"
                            fieldValues = fieldValues & ",@CurrencyRef_ListID"
                        End If
                        If ven.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", ven.CurrencyRef_FullName)
                            fieldNames = fieldNames & ",CurrencyRef_FullName"
                            fieldValues = fieldValues & ",@CurrencyRef_FullName"
                        End If

                        If ven.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", ven.SalesTaxCountry)
                            fieldNames = fieldNames & ",SalesTaxCountry"
                            fieldValues = fieldValues & ",@SalesTaxCountry"
                        End If
                        If ven.IsSalesTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(ven.IsSalesTaxAgency))
                            fieldNames = fieldNames & ",IsSalesTaxAgency"
                            fieldValues = fieldValues & ",@IsSalesTaxAgency"
                        End If
                        If ven.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", ven.SalesTaxReturnRef_ListID)
                            fieldNames = fieldNames & ",SalesTaxReturnRef_ListID"
                            fieldValues = fieldValues & ",@SalesTaxReturnRef_ListID"
                        End If
                        If ven.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", ven.SalesTaxReturnRef_FullName)
                            fieldNames = fieldNames & ",SalesTaxReturnRef_FullName"
                            fieldValues = fieldValues & ",@SalesTaxReturnRef_FullName"
                        End If

                        If ven.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", ven.TaxRegistrationNumber)
                            fieldNames = fieldNames & ",TaxRegistrationNumber"
                            fieldValues = fieldValues & ",@TaxRegistrationNumber"
                        End If
                        If ven.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", ven.ReportingPeriod)
                            fieldNames = fieldNames & ",ReportingPeriod"
                            fieldValues = fieldValues & ",@ReportingPeriod"
                        End If

                        If ven.IsTaxTrackedOnPurchases <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(ven.IsTaxTrackedOnPurchases))
                            fieldNames = fieldNames & ",IsTaxTrackedOnPurchases"
                            fieldValues = fieldValues & ",@IsTaxTrackedOnPurchases"
                        End If
                        If ven.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", ven.TaxOnPurchasesAccountRef_ListID)
                            fieldNames = fieldNames & ",TaxOnPurchasesAccountRef_ListID"
                            fieldValues = fieldValues & ",@TaxOnPurchasesAccountRef_ListID"
                        End If
                        If ven.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", ven.TaxOnPurchasesAccountRef_FullName)
                            fieldNames = fieldNames & ",TaxOnPurchasesAccountRef_FullName"
                            fieldValues = fieldValues & ",@TaxOnPurchasesAccountRef_FullName"
                        End If


                        If ven.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(ven.IsTaxTrackedOnSales))
                            fieldNames = fieldNames & ",IsTaxTrackedOnSales"
                            fieldValues = fieldValues & ",@IsTaxTrackedOnSales"
                        End If
                        If ven.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", ven.TaxOnSalesAccountRef_ListID)
                            fieldNames = fieldNames & ",TaxOnSalesAccountRef_ListID"
                            fieldValues = fieldValues & ",@TaxOnSalesAccountRef_ListID"
                        End If
                        If ven.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", ven.TaxOnSalesAccountRef_FullName)
                            fieldNames = fieldNames & ",TaxOnSalesAccountRef_FullName"
                            fieldValues = fieldValues & ",@TaxOnSalesAccountRef_FullName"
                        End If

                        If ven.IsTaxOnTax <> "" Then
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(ven.IsTaxOnTax))
                            fieldNames = fieldNames & ",IsTaxOnTax"
                            fieldValues = fieldValues & ",@IsTaxOnTax"
                        End If

                        ' The custom fields are the exception on insert. They are always listed,
                        ' with DBNull when empty, so every insert carries CustomField1 through
                        ' CustomField15.
                        If ven.CustomField1 <> "" Then
                            ' Only the empty string maps to DBNull. Any other text is inserted as
                            ' it stands.
                            .Parameters.AddWithValue("@CustomField1", ven.CustomField1)
                        Else

                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' These appends sit outside the If, so the column is named in the insert
                        ' even when its value is DBNull.
                        fieldNames = fieldNames & ",CustomField1"
                        fieldValues = fieldValues & ",@CustomField1"
                        If ven.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", ven.CustomField2)
                        Else

                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField2"
                        fieldValues = fieldValues & ",@CustomField2"
                        If ven.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", ven.CustomField3)
                        Else

                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField3"
                        fieldValues = fieldValues & ",@CustomField3"
                        If ven.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", ven.CustomField4)
                        Else

                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField4"
                        fieldValues = fieldValues & ",@CustomField4"
                        If ven.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", ven.CustomField5)
                        Else

                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField5"
                        fieldValues = fieldValues & ",@CustomField5"
                        If ven.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", ven.CustomField6)
                        Else

                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField6"
                        fieldValues = fieldValues & ",@CustomField6"
                        If ven.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", ven.CustomField7)
                        Else

                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField7"
                        fieldValues = fieldValues & ",@CustomField7"
                        If ven.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", ven.CustomField8)
                        Else

                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField8"
                        fieldValues = fieldValues & ",@CustomField8"
                        If ven.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", ven.CustomField9)
                        Else

                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField9"
                        fieldValues = fieldValues & ",@CustomField9"
                        If ven.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", ven.CustomField10)
                        Else

                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField10"
                        fieldValues = fieldValues & ",@CustomField10"
                        If ven.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", ven.CustomField11)
                        Else

                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField11"
                        fieldValues = fieldValues & ",@CustomField11"
                        If ven.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", ven.CustomField12)
                        Else

                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField12"
                        fieldValues = fieldValues & ",@CustomField12"
                        If ven.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", ven.CustomField13)
                        Else

                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField13"
                        fieldValues = fieldValues & ",@CustomField13"
                        If ven.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", ven.CustomField14)
                        Else

                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField14"
                        fieldValues = fieldValues & ",@CustomField14"
                        If ven.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", ven.CustomField15)
                        Else

                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        fieldNames = fieldNames & ",CustomField15"
                        fieldValues = fieldValues & ",@CustomField15"

                        ' UserData is listed only when non-empty, so an insert without it falls
                        ' back to the column default.
                        If ven.UserData <> "" Then
                            ' When called from ModRecords, this is the gUserData value set just
                            ' before SendResponseToDatabase.
                            .Parameters.AddWithValue("@UserData", ven.UserData)
                            fieldNames = fieldNames & ",UserData"
                            fieldValues = fieldValues & ",@UserData"
                        End If
                        ' Joins the two lists into the final statement. Connector/NET binds
                        ' parameters by name, so the order of the AddWithValue calls does not have
                        ' to match the order of the placeholders.
                        sSQLCmdMySQL = sSQLCmdMySQL & fieldNames & " ) VALUES ( " & fieldValues & " )"


                        ' The shared connection is attached here, not opened; it must already be
                        ' open for ExecuteNonQuery to run.
                        .Connection = oConnMySQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = sSQLCmdMySQL

                    End With

                    ' Runs the single INSERT for this vendor. The affected-row count it returns is
                    ' not read.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposed only after a successful run, the same as on the update path.
                    commandMySQL.Dispose()

                    ' gRowsAdded and gRowsUpdated are the two globals that RecordEvent adds
                    ' together below.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

                ' Progress counts vendors written so far on both paths against gtotalRecord. A
                ' vendor that failed adds nothing, so each failure leaves the reported figure one
                ' short of the total.
                RaiseEvent RecordEvent(GlobalVariable.gRowsAdded + GlobalVariable.gRowsUpdated, gtotalRecord)

                ' These sums are reached only after the vendor's main statement succeeded, so they
                ' count children of written vendors only. They are the totals passed to
                ' ChildRecordEvent in the passes below.
                totalAddConList = totalAddConList + ven.additionalContactList.Count
                totalAddNotesList = totalAddNotesList + ven.AdditionalNotesRetList.Count
                totalConRetList = totalConRetList + ven.contactsRetList.Count
                totalpref_accountList = totalpref_accountList + ven.prefillAccountRetList.Count

            Catch ex As Exception

                ' The log gets the ListID and the statement text. The text holds only placeholder
                ' names, so parameter values do not appear in it. The loop then continues with the
                ' next vendor.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ven.ListID & ". " & sSQLCmdMySQL & " " & ex.Message, gMyName, False)
                ' The last NewError argument is empty here, while ModRecords passes
                ' gIDKEYUpdating.
                Call NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

            End Try


        Next

        ' Child tables are written only after the main pass has sent every vendor row. They are
        ' written one table at a time across all vendors: additional contacts, then contacts, then
        ' notes, then prefill accounts. These passes visit every vendor in the list, including any
        ' whose main row failed above.
        If gSupportSubTablesPopulate = True Then

            'populate additionalcontactret
            For Each ven As Vendor In _vendorList

                ' A non-empty list replaces a vendor's existing rows in this table. For a vendor
                ' with an empty list they are only deleted, in the Else branch below.
                If ven.additionalContactList.Count > 0 Then

                    Try 'delete the additionalcontact rows that exists for this ParentListID
                        ' Raised before the cancel check, so a run cancelled at this point still
                        ' shows this status once.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' The cancel check sits inside the list test, so it is reached only for
                        ' vendors that have entries. Exit Sub leaves every row already written in
                        ' place.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Existing rows for this vendor are removed before the new ones are
                        ' inserted, so repeated runs do not pile up copies. If an insert fails
                        ' part way, the delete and the earlier inserts have already run, and the
                        ' rest of this vendor's list is not written. Nothing in this method rolls
                        ' them back. The Catch logs it and the next vendor proceeds.
                        Call DeleteChildRecordFromDB("additionalcontactret", ven.ListID)

                        ' Named before the first insert. The empty-name call after the loop closes
                        ' it. If an insert throws, that closing call is skipped, and the Catch
                        ' does not raise it either.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")

                        ' Repeats the status raised at the top of this Try, so each vendor with
                        ' entries shows it twice.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        Dim i3 As Long = 0
                        ' con's type is inferred from the list's element type. Four of its members
                        ' are read: ContactName, ContactValue, PARENT_IDKEY and SeqNum.
                        For Each con In ven.additionalContactList
                            ' i3 restarts for each vendor, so the position reported is within this
                            ' vendor's list.
                            i3 = i3 + 1
                            ' Example: with vendors holding 3 and 2 entries, the total is 5, and
                            ' listeners see 1/5, 2/5, 3/5, then 1/5, 2/5.
                            RaiseEvent ChildRecordEvent(i3, totalAddConList)

                            ' Both lists are cleared per row so the previous row's columns do not
                            ' carry into this statement.
                            fieldNames = ""
                            fieldValues = ""
                            sSQLCmdMySQL = "INSERT INTO additionalcontactret ( "

                            ' One command per row. Rows go to the server one by one, not in a
                            ' batch.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                ' ContactName is the only column without a leading comma, so it
                                ' has to stay first in this list.
                                If con.ContactName <> "" Then
                                    ' ContactName and ContactValue are text columns, each listed
                                    ' only when non-empty.
                                    .Parameters.AddWithValue("@ContactName", con.ContactName)
                                    fieldNames = fieldNames & "ContactName"
                                    fieldValues = fieldValues & "@ContactName"
                                End If

                                If con.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", con.ContactValue)
                                    fieldNames = fieldNames & ",ContactValue"
                                    fieldValues = fieldValues & ",@ContactValue"
                                End If

                                ' PARENT_IDKEY is taken from the list entry itself; this code does
                                ' not fill it from ven.ListID. So the link written to the row is
                                ' whatever value the entry already carries, while the delete above
                                ' is keyed on the vendor's ListID.
                                If con.PARENT_IDKEY <> "" Then
                                    ' Listed only when non-empty, so an entry without a parent key
                                    ' is inserted without that column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", con.PARENT_IDKEY)
                                    fieldNames = fieldNames & ",PARENT_IDKEY"
                                    fieldValues = fieldValues & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out. Any other value, including 0, is sent as text through
                                ' ToString; 3 goes as the string "3".
                                If con.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", con.SeqNum.ToString)
                                    fieldNames = fieldNames & ",SeqNum"
                                    fieldValues = fieldValues & ",@SeqNum"
                                End If

                                ' Example: an entry with ContactName, ContactValue and SeqNum 0
                                ' gives "INSERT INTO additionalcontactret (
                                ' ContactName,ContactValue,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@SeqNum )", with @SeqNum sent as "0".
                                sSQLCmdMySQL = sSQLCmdMySQL & fieldNames & " ) VALUES ( " & fieldValues & " )"

                                ' The child inserts use the same shared connection as the vendor
                                ' rows.
                                .Connection = oConnMySQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = sSQLCmdMySQL

                            End With

                            ' No transaction is started in this method, so each row is sent as its
                            ' own statement.
                            commandMySQL.ExecuteNonQuery()
                            ' Disposed once the row is written. The next entry builds a new
                            ' command.
                            commandMySQL.Dispose()
                        Next

                        ' Raised with an empty name after this vendor's list is written, pairing
                        ' with the named call before the inserts.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged statement is the last one built. If the delete or an event
                        ' handler threw, sSQLCmdMySQL can still hold text from an earlier vendor
                        ' or pass.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ven.ListID & ". " & sSQLCmdMySQL & " " & ex.Message, gMyName, False)
                        ' Logged with an empty last argument, the same as in the main pass.
                        Call NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

                    End Try

                Else

                    ' Vendors with an empty list still get the delete, so a vendor whose
                    ' additional contacts were all removed ends with none in this table. No status
                    ' or child events are raised for it.
                    Call DeleteChildRecordFromDB("additionalcontactret", ven.ListID)

                End If

            Next

            ' Second pass: contacts, each followed by its own nested additional contacts.
            For Each ven As Vendor In _vendorList

                ' A non-empty contact list triggers the delete-and-reinsert. An empty one goes to
                ' the Else delete below.
                If ven.contactsRetList.Count > 0 Then

                    Try 'delete the contactsRet rows that exists for this ParentListID
                        ' Raised before the cancel check, as in the first pass.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        ' A cancel here leaves the additional-contact pass complete and the notes
                        ' and prefill passes unrun.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Delete then reinsert, as in the additional-contact pass. The nested
                        ' additional contacts of each contact are also rewritten below.
                        Call DeleteChildRecordFromDB("contactsret", ven.ListID)

                        ' Names the table for listeners before any contact row is inserted.
                        RaiseEvent ChildTableEvent("ContactsRet")

                        ' Second identical status for this vendor, as in the first pass.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        ' Declared inside the Try, so it starts at 0 for each vendor with
                        ' contacts.
                        Dim i3 As Long = 0
                        For Each con In ven.contactsRetList
                            i3 = i3 + 1
                            ' Example: vendors with 3 and 2 contacts report 1/5, 2/5, 3/5, then
                            ' 1/5, 2/5. Nested additional contacts do not move this counter.
                            RaiseEvent ChildRecordEvent(i3, totalConRetList)

                            ' Cleared per contact, since the nested inserts below also reuse these
                            ' lists.
                            fieldNames = ""
                            fieldValues = ""
                            sSQLCmdMySQL = "INSERT INTO contactsret ( "

                            ' New command for this contact's row, replacing the one used for the
                            ' previous row.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()


                                ' ListID must remain the first column; it alone has no leading
                                ' comma.
                                If con.ListID <> "" Then
                                    ' The contact's own ListID, not the vendor's. It also keys the
                                    ' nested delete further down.
                                    .Parameters.AddWithValue("@ListID", con.ListID)
                                    fieldNames = fieldNames & "ListID"
                                    fieldValues = fieldValues & "@ListID"
                                End If

                                If con.TimeCreated <> "" Then
                                    ' Contact dates are parsed with the current culture. A bad
                                    ' date ends this vendor's contact pass in the Catch, and the
                                    ' contacts inserted before it are kept.
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(con.TimeCreated))
                                    fieldNames = fieldNames & ",TimeCreated"
                                    fieldValues = fieldValues & ",@TimeCreated"
                                End If
                                If con.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(con.TimeModified))
                                    fieldNames = fieldNames & ",TimeModified"
                                    fieldValues = fieldValues & ",@TimeModified"
                                End If

                                If con.EditSequence <> "" Then
                                    ' Stored as text without conversion, the same as the vendor's
                                    ' EditSequence.
                                    .Parameters.AddWithValue("@EditSequence", con.EditSequence)
                                    fieldNames = fieldNames & ",EditSequence"
                                    fieldValues = fieldValues & ",@EditSequence"
                                End If

                                If con.Contact <> "" Then
                                    ' Contact, Salutation and the name fields are text, each
                                    ' listed only when non-empty.
                                    .Parameters.AddWithValue("@Contact", con.Contact)
                                    fieldNames = fieldNames & ",Contact"
                                    fieldValues = fieldValues & ",@Contact"
                                End If

                                If con.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", con.Salutation)
                                    fieldNames = fieldNames & ",Salutation"
                                    fieldValues = fieldValues & ",@Salutation"
                                End If

                                If con.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", con.FirstName)
                                    fieldNames = fieldNames & ",FirstName"
                                    fieldValues = fieldValues & ",@FirstName"
                                End If

                                If con.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", con.MiddleName)
                                    fieldNames = fieldNames & ",MiddleName"
                                    fieldValues = fieldValues & ",@MiddleName"
                                End If

                                If con.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", con.LastName)
                                    fieldNames = fieldNames & ",LastName"
                                    fieldValues = fieldValues & ",@LastName"
                                End If

                                If con.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", con.JobTitle)
                                    fieldNames = fieldNames & ",JobTitle"
                                    fieldValues = fieldValues & ",@JobTitle"
                                End If

                                If con.PARENT_IDKEY <> "" Then
                                    ' As in the first pass, the parent link is whatever value the
                                    ' contact entry carries.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", con.PARENT_IDKEY)
                                    fieldNames = fieldNames & ",PARENT_IDKEY"
                                    fieldValues = fieldValues & ",@PARENT_IDKEY"
                                End If

                                If con.SeqNum <> -1 Then
                                    ' Same -1 rule as the other child tables; the value is sent as
                                    ' text.
                                    .Parameters.AddWithValue("@SeqNum", con.SeqNum.ToString)
                                    fieldNames = fieldNames & ",SeqNum"
                                    fieldValues = fieldValues & ",@SeqNum"
                                End If

                                ' Example for a contact with ListID, FirstName and SeqNum 2:
                                ' "INSERT INTO contactsret ( ListID,FirstName,SeqNum ) VALUES (
                                ' @ListID,@FirstName,@SeqNum )", with @SeqNum sent as "2".
                                sSQLCmdMySQL = sSQLCmdMySQL & fieldNames & " ) VALUES ( " & fieldValues & " )"

                                ' The same shared connection as every other statement in this
                                ' method.
                                .Connection = oConnMySQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = sSQLCmdMySQL

                            End With

                            ' The contact row is written before its nested entries, so a failure
                            ' in a nested insert leaves this contact in place.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                            ' Contacts carry their own additional contacts. These are cleared by
                            ' the contact's ListID, not the vendor's, and written into the same
                            ' additionalcontactret table used by the vendor-level pass. This
                            ' delete runs for every contact inserted, even one whose nested list
                            ' is empty. The nested rows raise no ChildRecordEvent, so progress
                            ' counts only the contacts themselves.
                            Call DeleteChildRecordFromDB("additionalcontactret", con.ListID)

                            ' con5 entries are written with the same four columns as vendor-level
                            ' additional contacts.
                            For Each con5 In con.additionalContactList

                                ' Reset for each nested entry, overwriting the contact's lists
                                ' built above.
                                fieldNames = ""
                                fieldValues = ""
                                ' The same column rules apply as in the vendor-level pass, because
                                ' both write to the same table.
                                sSQLCmdMySQL = "INSERT INTO additionalcontactret ( "

                                ' A new command for each nested row.
                                commandMySQL = New MySqlCommand()
                                With commandMySQL
                                    .Parameters.Clear()

                                    ' ContactName is again the first column and the only one
                                    ' without a leading comma.
                                    If con5.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", con5.ContactName)
                                        fieldNames = fieldNames & "ContactName"
                                        fieldValues = fieldValues & "@ContactName"
                                    End If

                                    If con5.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", con5.ContactValue)
                                        fieldNames = fieldNames & ",ContactValue"
                                        fieldValues = fieldValues & ",@ContactValue"
                                    End If

                                    ' The nested entry's PARENT_IDKEY is taken as the entry holds
                                    ' it, the same as at vendor level.
                                    If con5.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", con5.PARENT_IDKEY)
                                        fieldNames = fieldNames & ",PARENT_IDKEY"
                                        fieldValues = fieldValues & ",@PARENT_IDKEY"
                                    End If

                                    ' Same -1 rule; other values are sent as text.
                                    If con5.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", con5.SeqNum.ToString)
                                        fieldNames = fieldNames & ",SeqNum"
                                        fieldValues = fieldValues & ",@SeqNum"
                                    End If

                                    ' Example: a nested entry with ContactName and SeqNum 1 gives
                                    ' "INSERT INTO additionalcontactret ( ContactName,SeqNum )
                                    ' VALUES ( @ContactName,@SeqNum )".
                                    sSQLCmdMySQL = sSQLCmdMySQL & fieldNames & " ) VALUES ( " & fieldValues & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = Data.CommandType.Text
                                    .CommandText = sSQLCmdMySQL

                                End With

                                ' A failure here skips this contact's remaining nested entries,
                                ' the vendor's remaining contacts and the closing ChildTableEvent.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()

                            Next
                        Next

                        ' Closes the contact table for this vendor after all its contacts and
                        ' their nested entries are written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged statement is whichever was built last: either a contactsret
                        ' insert or a nested additionalcontactret insert.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ven.ListID & ". " & sSQLCmdMySQL & " " & ex.Message, gMyName, False)
                        Call NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

                    End Try

                Else

                    ' This branch deletes contactsret rows keyed on the vendor's ListID. It makes
                    ' no delete in additionalcontactret for the contacts' ListIDs.
                    Call DeleteChildRecordFromDB("contactsret", ven.ListID)

                End If
            Next

            ' Third pass: additional notes.
            For Each ven As Vendor In _vendorList

                ' Same split as the other passes: a non-empty list is replaced, and an empty one
                ' is only deleted.
                If ven.AdditionalNotesRetList.Count > 0 Then

                    Try 'delete the additionalnote rows that exists for this ParentListID
                        ' Raised before the cancel check, as in the earlier passes.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Keyed on the vendor's ListID, like the other vendor-level deletes.
                        Call DeleteChildRecordFromDB("additionalnotesret", ven.ListID)

                        ' Names the notes table before its first insert. The empty-name call after
                        ' the loop closes it.
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")

                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        ' The counter has a different name from the other passes but restarts per
                        ' vendor in the same way.
                        Dim i2 As Long = 0
                        For Each note In ven.AdditionalNotesRetList
                            i2 = i2 + 1
                            ' The total is totalAddNotesList, summed in the main pass from
                            ' AdditionalNotesRetList sizes.
                            RaiseEvent ChildRecordEvent(i2, totalAddNotesList)

                            fieldNames = ""
                            fieldValues = ""
                            sSQLCmdMySQL = "INSERT INTO additionalnotesret ( "

                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                ' NoteID is the only column without a leading comma, so it has to
                                ' stay first.
                                If note.NoteID <> "" Then
                                    ' Integer.Parse throws on non-numeric text or on values
                                    ' outside the Int32 range, for example 2147483648. That ends
                                    ' this vendor's note pass through the Catch, with the notes
                                    ' inserted so far kept.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(note.NoteID))
                                    ' NoteID is the first column and the only one without a
                                    ' leading comma.
                                    fieldNames = fieldNames & "NoteID"
                                    fieldValues = fieldValues & "@NoteID"
                                End If

                                If note.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture. A bad date ends
                                    ' this vendor's note pass in the Catch, and the notes written
                                    ' so far are kept.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(note.DateNote))
                                    fieldNames = fieldNames & ",DateNote"
                                    fieldValues = fieldValues & ",@DateNote"
                                End If

                                If note.Notes <> "" Then
                                    ' The note text is bound as it stands, with no trimming or
                                    ' length check here.
                                    .Parameters.AddWithValue("@Notes", note.Notes)
                                    fieldNames = fieldNames & ",Notes"
                                    fieldValues = fieldValues & ",@Notes"
                                End If

                                If note.PARENT_IDKEY <> "" Then
                                    ' Listed only when non-empty, and taken from the note entry,
                                    ' not from the vendor.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", note.PARENT_IDKEY)
                                    fieldNames = fieldNames & ",PARENT_IDKEY"
                                    fieldValues = fieldValues & ",@PARENT_IDKEY"
                                End If

                                If note.SeqNum <> -1 Then
                                    ' Same -1 rule as the other child tables.
                                    .Parameters.AddWithValue("@SeqNum", note.SeqNum.ToString)
                                    fieldNames = fieldNames & ",SeqNum"
                                    fieldValues = fieldValues & ",@SeqNum"
                                End If

                                ' Example: NoteID "7" with Notes set gives "INSERT INTO
                                ' additionalnotesret ( NoteID,Notes ) VALUES ( @NoteID,@Notes )".
                                ' @NoteID is sent as the Integer 7, not as text.
                                sSQLCmdMySQL = sSQLCmdMySQL & fieldNames & " ) VALUES ( " & fieldValues & " )"

                                ' The same shared connection as every other statement in this
                                ' method.
                                .Connection = oConnMySQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = sSQLCmdMySQL

                            End With

                            ' One statement per note. No transaction is started here.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next

                        ' Closes the notes table for this vendor. It is skipped when an insert
                        ' throws.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged text is the last statement built, usually the note insert
                        ' that failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ven.ListID & ". " & sSQLCmdMySQL & " " & ex.Message, gMyName, False)
                        Call NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

                    End Try

                Else

                    ' Vendors whose note list is empty have their existing note rows deleted, with
                    ' no events raised.
                    Call DeleteChildRecordFromDB("additionalnotesret", ven.ListID)

                End If
            Next

            ' Last pass: prefill accounts. Unlike the other three passes, there is no Else branch,
            ' so a vendor with an empty prefill list keeps whatever prefillaccountret rows it
            ' already has.
            For Each ven As Vendor In _vendorList

                ' Only vendors with entries reach the delete-and-reinsert below.
                If ven.prefillAccountRetList.Count > 0 Then

                    Try 'delete the prefill_account rows that exists for this ParentListID
                        ' Raised before the cancel check, as in the earlier passes.
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")

                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Prefill accounts are replaced as a set, keyed on the vendor's ListID, in
                        ' the same way as the other child tables.
                        Call DeleteChildRecordFromDB("prefillaccountret", ven.ListID)

                        ' Names the prefill table before its first insert. The empty-name call
                        ' after the loop closes it.
                        RaiseEvent ChildTableEvent("PrefillAccountRef")

                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")

                        ' Restarts at 0 for each vendor with prefill accounts.
                        Dim i3 As Long = 0
                        For Each paccount In ven.prefillAccountRetList
                            i3 = i3 + 1
                            ' Progress counts against totalpref_accountList, the sum over vendors
                            ' written in the main pass.
                            RaiseEvent ChildRecordEvent(i3, totalpref_accountList)

                            fieldNames = ""
                            fieldValues = ""
                            sSQLCmdMySQL = "INSERT INTO prefillaccountret ( "

                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                ' The ListID written here is the account's own, not the vendor's.
                                ' It must stay first because it alone has no leading comma.
                                If paccount.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", paccount.ListID)
                                    fieldNames = fieldNames & "ListID"
                                    fieldValues = fieldValues & "@ListID"
                                End If

                                If paccount.FullName <> "" Then
                                    ' The account's full name is text, listed only when non-empty.
                                    .Parameters.AddWithValue("@FullName", paccount.FullName)
                                    fieldNames = fieldNames & ",FullName"
                                    fieldValues = fieldValues & ",@FullName"
                                End If

                                If paccount.PARENT_IDKEY <> "" Then
                                    ' The parent link is taken from the account entry as it
                                    ' stands.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", paccount.PARENT_IDKEY)
                                    fieldNames = fieldNames & ",PARENT_IDKEY"
                                    fieldValues = fieldValues & ",@PARENT_IDKEY"
                                End If

                                If paccount.SeqNum <> -1 Then
                                    ' Same -1 rule; other values are sent as text.
                                    .Parameters.AddWithValue("@SeqNum", paccount.SeqNum.ToString)
                                    fieldNames = fieldNames & ",SeqNum"
                                    fieldValues = fieldValues & ",@SeqNum"
                                End If

                                ' Example: an account with ListID, FullName and SeqNum 0 gives
                                ' "INSERT INTO prefillaccountret ( ListID,FullName,SeqNum ) VALUES
                                ' ( @ListID,@FullName,@SeqNum )", with @SeqNum sent as "0".
                                sSQLCmdMySQL = sSQLCmdMySQL & fieldNames & " ) VALUES ( " & fieldValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = sSQLCmdMySQL

                            End With

                            ' One statement per account, run on the shared connection.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next

                        ' Closes the prefill table for this vendor. It is skipped when an insert
                        ' throws.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged text is the last statement built, usually the prefill insert
                        ' that failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ven.ListID & ". " & sSQLCmdMySQL & " " & ex.Message, gMyName, False)
                        ' Logged with an empty last argument, the same as in the other passes. The
                        ' loop then moves on to the next vendor.
                        Call NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")

                    End Try

                End If

            Next

        End If

    End Sub
End Class
