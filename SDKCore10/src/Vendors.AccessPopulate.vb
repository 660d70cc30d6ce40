Imports SDKCore10.Constants
Imports SDKCore10.Enumerations
Imports SDKCore10.GlobalVariable
Imports SDKCore10.ModuleAccess
Imports SDKCore10.ModuleCounters
Imports SDKCore10.ModuleOracle
Imports SDKCore10.Module_SDKCore
Partial Public Class Vendors

#Region "DB Populate                                                    "

    ''' <summary>
    ''' Writes each vendor to the vendor table, updating by ListID when the lookup finds a match and
    ''' inserting otherwise. It then rewrites four child tables from the same list. Each vendor, and
    ''' each vendor's child set, has its own Try block, so one bad record is logged and the rest
    ''' still run. No transaction is set on these commands, so a cancel or a failure leaves the rows
    ''' already written in place.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _vendorList As List(Of Vendor))
        ' Sql holds only the text of the existence query. It is set inside the flag test, so when
        ' that test is false no query text is built and the choice between update and insert rests
        ' on rowCount alone.
        Dim Sql As String = ""
        ' command is shared by the vendor loop and all four child phases. Each Catch logs whatever
        ' it holds when the exception is thrown. A failure in a child phase therefore logs the
        ' last child statement being built, not the vendor's own statement.
        Dim command As String = ""
        ' SqlV collects the column names of an INSERT. Every phase resets it to "" before building
        ' each insert, so no column from one statement carries into the next.
        Dim SqlV As String = ""
        ' SqlP grows in step with SqlV and with the parameter collection. After ListID and Name
        ' are added, for example, SqlV is "ListID,Name", SqlP is "@ListID,@Name", and the command
        ' holds two parameters in that order.
        Dim SqlP As String = ""
        ' Declared outside the loop and assigned only by the lookup below. When the lookup is
        ' skipped, it keeps the previous vendor's result, or 0 for the first vendor, which sends
        ' that vendor to the insert branch.
        Dim rowCount As Object = 0
        ' Running totals of child items, summed only over vendors whose parent write succeeded.
        ' They serve as the second argument to ChildRecordEvent in the child phases. For example,
        ' vendors with 3 and 2 additional contacts give totalContact = 5.
        Dim totalContact As Long = 0
        ' The four totals are complete only once the vendor loop has finished. Every child phase
        ' runs after that loop, so each ChildRecordEvent gets the final total for its table rather
        ' than a running one.
        Dim totalNotes As Long = 0
        ' totalCContact counts contact records only. The additional contacts nested inside each
        ' contact are not added to any total here.
        Dim totalCContact As Long = 0
        ' totalPrefill is passed to ChildRecordEvent in the last phase, the prefill accounts.
        Dim totalPrefill As Long = 0

        ' Vendors are written in list order. An empty list skips this loop and every child loop,
        ' so no status, record or child event is raised at all.
        For Each row As Vendor In _vendorList

            ' The Try spans the cancel check, the lookup, the building of the statement, its
            ' execution and the child totals. Any exception on that path, a failed type conversion
            ' included, ends work on this vendor only, and the loop goes on to the next one.
            Try

                ' Checked once per vendor before any write for it. Exiting here also skips all
                ' four child phases below.
                If gCancel Then
                    ' Raised before leaving so the caller learns the run stopped. Rows written for
                    ' earlier vendors stay, and gRowsAdded and gRowsUpdated keep the counts they
                    ' had reached.
                    RaiseEvent CancelEvent()
                    ' This leaves the whole method, not just the loop. None of the four child
                    ' phases then runs for any vendor, including those already written in this
                    ' pass.
                    Exit Sub
                End If

                ' Cleared before the lookup, so a failure in the existence check does not log the
                ' previous vendor's SQL.
                command = ""
                ' The same status text is raised whether the vendor is later updated or inserted.
                ' It comes before the lookup, so a vendor that then fails has still shown this
                ' status.
                RaiseEvent StatusEvent("Sending to database: Vendor")

                ' Or evaluates all three operands. They are plain flag reads, so this is the same
                ' as OrElse. When none of the flags is set, no query is made and the branch
                ' depends on rowCount as it already stands.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' ListID goes in as a parameter rather than being spliced into the text, so
                    ' quotes or other characters in it cannot change the query.
                    Sql = "SELECT COUNT(*) FROM vendor WHERE ListID = @ListID"
                    ' commandAccess and oConnAccess are declared outside this method and shared by
                    ' every statement it runs. The connection is not opened here. OleDbCommand
                    ' needs an open connection to execute, and the exception it raises otherwise
                    ' is caught like any other, so the vendor is skipped.
                    commandAccess = New OleDb.OleDbCommand(Sql, oConnAccess)
                    ' If() turns a Nothing ListID into "", so the parameter always carries a
                    ' string.
                    commandAccess.Parameters.AddWithValue("@ListID", If(row.ListID, ""))
                    ' COUNT(*) returns one number, 0 when no row has this ListID. For example, one
                    ' stored row with the ListID gives 1 and sends the vendor to the update
                    ' branch, while 0 sends it to the insert.
                    rowCount = commandAccess.ExecuteScalar()
                End If

                ' rowCount is an Object holding the scalar from COUNT(*), compared late-bound. Any
                ' count of one or more takes the update branch. If several rows share this ListID,
                ' the WHERE below updates all of them.
                If rowCount > 0 Then

                    ' Under OLE DB, placeholders are bound by position, not by name. Each
                    ' AddWithValue below must come in the same order as its @name appears in the
                    ' SET text. That is why the ListID parameter for the WHERE clause is added
                    ' last.
                    command = "UPDATE vendor Set "


                    ' A fresh command is built for the update, so none of the lookup's parameters
                    ' are carried over. Under positional binding, the lookup's @ListID would
                    ' otherwise fill the first SET slot.
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess

                        ' A newly created command has an empty collection, so this call changes
                        ' nothing here. It would matter only if the same object were reused.
                        .Parameters.Clear()

                        ' In VB, Nothing compares equal to "", so this test skips both. Fields
                        ' tested this way without an Else are left out of the SET list when empty,
                        ' and the stored value is kept. TimeCreated is the only clause written
                        ' without a leading comma; every later clause brings its own.
                        If row.TimeCreated <> "" Then
                            ' Parsed with the current culture. Text that does not parse throws
                            ' FormatException, which sends this vendor to the Catch below before
                            ' any write happens.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(row.TimeCreated))
                            ' When TimeCreated is present it opens the SET list, giving "UPDATE
                            ' vendor Set TimeCreated =@TimeCreated". When it is empty, the next
                            ' clause starts the list with a leading comma, which the Replace after
                            ' the last field removes.
                            command = command & "TimeCreated =@TimeCreated"
                        End If



                        If row.TimeModified <> "" Then
                            ' Converting to DateTime hands the provider a date value rather than
                            ' text. An empty TimeModified keeps the stored time, so a record that
                            ' lacks one does not wipe it.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(row.TimeModified))
                            command = command & ",TimeModified=@TimeModified"
                        End If

                        If row.EditSequence <> "" Then
                            ' EditSequence is passed through unchanged as text. When it is empty
                            ' it is left out of the SET list, and the stored value stays.
                            .Parameters.AddWithValue("@EditSequence", row.EditSequence)
                            command = command & ",EditSequence=@EditSequence"
                        End If

                        If row.Name <> "" Then
                            ' An empty Name is left out of the SET list, so a record that arrives
                            ' without a name keeps the name already stored instead of clearing it.
                            .Parameters.AddWithValue("@Name", row.Name)
                            command = command & ",Name=@Name"
                        End If

                        If row.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any case and
                            ' with surrounding spaces. Text such as "1" or "yes" throws
                            ' FormatException and the vendor is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(row.IsActive))
                            command = command & ",IsActive=@IsActive"
                        End If

                        ' Unlike the fields above, this column is always in the SET list. An empty
                        ' value writes NULL and clears what was stored. The same holds for every
                        ' field below that has an Else branch writing DBNull.Value.
                        If row.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID and ClassRef_FullName are tested separately. A
                            ' record with only one of them set writes that one and NULL into the
                            ' other.
                            .Parameters.AddWithValue("@ClassRef_ListID", row.ClassRef_ListID)
                        Else
                            .Parameters.AddWithValue("@ClassRef_ListID", DBNull.Value)
                        End If
                        ' The clause is appended after the If, outside both branches. Each branch
                        ' adds exactly one @ClassRef_ListID parameter, so the placeholder and its
                        ' value keep the same position whichever branch runs.
                        command = command & ",ClassRef_ListID=@ClassRef_ListID"

                        If row.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", row.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", DBNull.Value)
                        End If
                        command = command & ",ClassRef_FullName=@ClassRef_FullName"

                        If row.IsTaxAgency <> "" Then
                            ' Like IsActive, this flag is written only when present. An empty
                            ' value keeps the stored flag, and text other than True or False sends
                            ' the vendor to the Catch before any write.
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(row.IsTaxAgency))
                            command = command & ",IsTaxAgency=@IsTaxAgency"
                        End If

                        If row.CompanyName <> "" Then
                            ' CompanyName is in the group that is always written. A vendor sent
                            ' without a company name has any stored company name replaced by NULL.
                            .Parameters.AddWithValue("@CompanyName", row.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", DBNull.Value)
                        End If
                        command = command & ",CompanyName=@CompanyName"

                        If row.Salutation <> "" Then
                            ' Salutation through JobTitle follow the same rule, each on its own. A
                            ' record with only FirstName and LastName, for example, writes NULL
                            ' into Salutation, MiddleName and JobTitle.
                            .Parameters.AddWithValue("@Salutation", row.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", DBNull.Value)
                        End If
                        command = command & ",Salutation=@Salutation"

                        If row.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", row.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", DBNull.Value)
                        End If
                        command = command & ",FirstName=@FirstName"

                        If row.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", row.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", DBNull.Value)
                        End If
                        command = command & ",MiddleName=@MiddleName"

                        If row.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", row.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", DBNull.Value)
                        End If
                        command = command & ",LastName=@LastName"

                        If row.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", row.JobTitle)
                        Else
                            .Parameters.AddWithValue("@JobTitle", DBNull.Value)
                        End If
                        command = command & ",JobTitle=@JobTitle"

                        If row.VendorAddress_Addr1 <> "" Then
                            ' The five address lines and the city, state, postal code, country and
                            ' note are each tested on their own. A vendor with only Addr1 and City
                            ' set writes those two and NULL into the other eight vendor address
                            ' columns.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", row.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Addr1=@VendorAddress_Addr1"

                        If row.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", row.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Addr2=@VendorAddress_Addr2"

                        If row.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", row.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Addr3=@VendorAddress_Addr3"


                        ' Any non-empty string compares greater than "", and Nothing counts as "",
                        ' so this behaves like the <> tests around it.
                        If row.VendorAddress_Addr4 > "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", row.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Addr4=@VendorAddress_Addr4"

                        If row.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", row.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Addr5=@VendorAddress_Addr5"

                        If row.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", row.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_City=@VendorAddress_City"

                        If row.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", row.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_State=@VendorAddress_State"

                        If row.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", row.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"

                        If row.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", row.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Country=@VendorAddress_Country"

                        If row.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", row.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", DBNull.Value)
                        End If
                        command = command & ",VendorAddress_Note=@VendorAddress_Note"

                        If row.ShipAddress_Addr1 <> "" Then
                            ' The ship address follows the vendor address block column for column,
                            ' under the same rule: present values are written and empty ones
                            ' become NULL.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", row.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Addr1=@ShipAddress_Addr1"

                        If row.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", row.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Addr2=@ShipAddress_Addr2"

                        If row.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", row.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Addr3=@ShipAddress_Addr3"

                        If row.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", row.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Addr4=@ShipAddress_Addr4"

                        If row.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", row.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Addr5=@ShipAddress_Addr5"

                        If row.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", row.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_City=@ShipAddress_City"

                        If row.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", row.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_State=@ShipAddress_State"

                        If row.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", row.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"

                        If row.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", row.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Country=@ShipAddress_Country"

                        If row.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", row.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", DBNull.Value)
                        End If
                        command = command & ",ShipAddress_Note=@ShipAddress_Note"

                        If row.Phone <> "" Then
                            ' Phone, Mobile, Pager, AltPhone and Fax are stored as the text given.
                            ' No format check or conversion is done on them.
                            .Parameters.AddWithValue("@Phone", row.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", DBNull.Value)
                        End If
                        command = command & ",Phone=@Phone"

                        If row.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", row.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", DBNull.Value)
                        End If
                        command = command & ",Mobile=@Mobile"

                        If row.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", row.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", DBNull.Value)
                        End If
                        command = command & ",Pager=@Pager"

                        If row.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", row.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", DBNull.Value)
                        End If
                        command = command & ",AltPhone=@AltPhone"

                        If row.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", row.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", DBNull.Value)
                        End If
                        command = command & ",Fax=@Fax"

                        If row.Email <> "" Then
                            ' Email and Cc are written as text. An empty value clears whatever was
                            ' stored.
                            .Parameters.AddWithValue("@Email", row.Email)
                        Else
                            .Parameters.AddWithValue("@Email", DBNull.Value)
                        End If
                        command = command & ",Email=@Email"

                        If row.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", row.Cc)
                        Else
                            .Parameters.AddWithValue("@Cc", DBNull.Value)
                        End If
                        command = command & ",Cc=@Cc"

                        If row.Contact <> "" Then
                            ' Contact and AltContact here are columns of the vendor row itself.
                            ' The additional contacts and contact records go to separate tables in
                            ' the child phases after this loop.
                            .Parameters.AddWithValue("@Contact", row.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", DBNull.Value)
                        End If
                        command = command & ",Contact=@Contact"

                        If row.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", row.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", DBNull.Value)
                        End If
                        command = command & ",AltContact=@AltContact"

                        If row.NameOnCheck <> "" Then
                            ' NameOnCheck and AccountNumber follow the NULL-when-empty rule, so a
                            ' record without them clears the stored values.
                            .Parameters.AddWithValue("@NameOnCheck", row.NameOnCheck)
                        Else
                            .Parameters.AddWithValue("@NameOnCheck", DBNull.Value)
                        End If
                        command = command & ",NameOnCheck=@NameOnCheck"

                        If row.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", row.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", DBNull.Value)
                        End If
                        command = command & ",AccountNumber=@AccountNumber"

                        If row.Notes <> "" Then
                            ' This is the vendor's own Notes column. The notes list written to
                            ' additionalnotesret in a later phase is a separate set and does not
                            ' feed this value.
                            .Parameters.AddWithValue("@Notes", row.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", DBNull.Value)
                        End If
                        command = command & ",Notes=@Notes"

                        If row.VendorTypeRef_ListID <> "" Then
                            ' The VendorTypeRef pair is set field by field. A record carrying only
                            ' the full name stores NULL for the ListID.
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", row.VendorTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", DBNull.Value)
                        End If
                        command = command & ",VendorTypeRef_ListID=@VendorTypeRef_ListID"

                        If row.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", row.VendorTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", DBNull.Value)
                        End If
                        command = command & ",VendorTypeRef_FullName=@VendorTypeRef_FullName"

                        If row.TermsRef_ListID <> "" Then
                            ' TermsRef follows the same pattern as the other reference pairs: each
                            ' half is written on its own and becomes NULL when empty.
                            .Parameters.AddWithValue("@TermsRef_ListID", row.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", DBNull.Value)
                        End If
                        command = command & ",TermsRef_ListID=@TermsRef_ListID"

                        If row.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", row.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", DBNull.Value)
                        End If
                        command = command & ",TermsRef_FullName=@TermsRef_FullName"

                        ' Written only when present, so an empty CreditLimit keeps the stored
                        ' amount. It is parsed as Decimal with the current culture. For example,
                        ' "1234.50" gives 1234.50 where '.' is the decimal separator.
                        If row.CreditLimit <> "" Then
                            ' Decimal keeps the amount exact, without binary rounding. Because the
                            ' current culture is used, the same text can give a different number
                            ' or an error under a culture with other decimal and group separators.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(row.CreditLimit))
                            command = command & ",CreditLimit=@CreditLimit"
                        End If

                        If row.VendorTaxIdent <> "" Then
                            ' VendorTaxIdent is stored as the text given, and an empty one clears
                            ' the stored value.
                            .Parameters.AddWithValue("@VendorTaxIdent", row.VendorTaxIdent)
                        Else
                            .Parameters.AddWithValue("@VendorTaxIdent", DBNull.Value)
                        End If
                        command = command & ",VendorTaxIdent=@VendorTaxIdent"

                        If row.IsVendorEligibleFor1099 <> "" Then
                            ' This follows the same flag rule as IsActive: it is written only when
                            ' present and parsed by Convert.ToBoolean.
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(row.IsVendorEligibleFor1099))
                            command = command & ",IsVendorEligibleFor1099=@IsVendorEligibleFor1099"
                        End If

                        ' Same rule as CreditLimit: empty keeps the stored Balance, and text that
                        ' does not parse throws, so the whole vendor is skipped.
                        If row.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(row.Balance))
                            command = command & ",Balance=@Balance"
                        End If

                        If row.BillingRateRef_ListID <> "" Then
                            ' The BillingRateRef pair becomes NULL when empty, unlike Balance and
                            ' CreditLimit just above, which are left out.
                            .Parameters.AddWithValue("@BillingRateRef_ListID", row.BillingRateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BillingRateRef_ListID", DBNull.Value)
                        End If
                        command = command & ",BillingRateRef_ListID=@BillingRateRef_ListID"

                        If row.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", row.BillingRateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BillingRateRef_FullName", DBNull.Value)
                        End If
                        command = command & ",BillingRateRef_FullName=@BillingRateRef_FullName"

                        ' ExternalGUID and the two SalesTaxCodeRef fields have no Else branch.
                        ' When they are empty, the stored values stay as they are, unlike the
                        ' reference fields that are set to NULL.
                        If row.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", row.ExternalGUID)
                            command = command & ",ExternalGUID=@ExternalGUID"
                        End If

                        If row.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", row.SalesTaxCodeRef_ListID)
                            command = command & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If row.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", row.SalesTaxCodeRef_FullName)
                            command = command & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If


                        ' Left out when empty, so the stored date stays. The text is parsed with
                        ' the current culture, like the other dates.
                        If row.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(row.OpenBalanceDate))

                            command = command & ",OpenBalanceDate=@OpenBalanceDate"
                        End If


                        If row.CurrencyRef_ListID <> "" Then
                            ' The CurrencyRef pair becomes NULL when empty, like the other
                            ' reference pairs in this branch.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", row.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", DBNull.Value)
                        End If
                        command = command & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If row.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", row.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", DBNull.Value)
                        End If
                        command = command & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        If row.SalesTaxCountry <> "" Then
                            ' SalesTaxCountry is cleared to NULL when the record has no value for
                            ' it.
                            .Parameters.AddWithValue("@SalesTaxCountry", row.SalesTaxCountry)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCountry", DBNull.Value)
                        End If
                        command = command & ",SalesTaxCountry=@SalesTaxCountry"

                        If row.IsSalesTaxAgency <> "" Then
                            ' This is a flag under the flag rule: it is left out when empty, and
                            ' text other than True or False throws before the write.
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(row.IsSalesTaxAgency))
                            command = command & ",IsSalesTaxAgency=@IsSalesTaxAgency"
                        End If

                        If row.SalesTaxReturnRef_ListID <> "" Then
                            ' The SalesTaxReturnRef pair is written field by field, with NULL for
                            ' an empty half.
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", row.SalesTaxReturnRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", DBNull.Value)
                        End If
                        command = command & ",SalesTaxReturnRef_ListID=@SalesTaxReturnRef_ListID"

                        If row.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", row.SalesTaxReturnRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", DBNull.Value)
                        End If
                        command = command & ",SalesTaxReturnRef_FullName=@SalesTaxReturnRef_FullName"

                        If row.TaxRegistrationNumber <> "" Then
                            ' TaxRegistrationNumber and ReportingPeriod are text columns cleared
                            ' to NULL when empty. ReportingPeriod is stored as given, without
                            ' conversion.
                            .Parameters.AddWithValue("@TaxRegistrationNumber", row.TaxRegistrationNumber)
                        Else
                            .Parameters.AddWithValue("@TaxRegistrationNumber", DBNull.Value)
                        End If
                        command = command & ",TaxRegistrationNumber=@TaxRegistrationNumber"

                        If row.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", row.ReportingPeriod)
                        Else
                            .Parameters.AddWithValue("@ReportingPeriod", DBNull.Value)
                        End If
                        command = command & ",ReportingPeriod=@ReportingPeriod"

                        If row.IsTaxTrackedOnPurchases <> "" Then
                            ' The two tracking flags and IsTaxOnTax follow the flag rule, while
                            ' the account reference pairs near them are cleared to NULL. A record
                            ' with IsTaxTrackedOnPurchases empty and no account therefore keeps
                            ' the stored flag but loses the stored account reference.
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(row.IsTaxTrackedOnPurchases))
                            command = command & ",IsTaxTrackedOnPurchases=@IsTaxTrackedOnPurchases"
                        End If

                        If row.TaxOnPurchasesAccountRef_ListID <> "" Then
                            ' The TaxOnPurchasesAccountRef pair is always in the SET list, each
                            ' half written or set to NULL.
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", row.TaxOnPurchasesAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", DBNull.Value)
                        End If
                        command = command & ",TaxOnPurchasesAccountRef_ListID=@TaxOnPurchasesAccountRef_ListID"

                        If row.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", row.TaxOnPurchasesAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", DBNull.Value)
                        End If
                        command = command & ",TaxOnPurchasesAccountRef_FullName=@TaxOnPurchasesAccountRef_FullName"

                        If row.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(row.IsTaxTrackedOnSales))
                            command = command & ",IsTaxTrackedOnSales=@IsTaxTrackedOnSales"
                        End If

                        If row.TaxOnSalesAccountRef_ListID <> "" Then
                            ' The TaxOnSalesAccountRef pair is handled in the same way as the
                            ' purchases pair above.
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", row.TaxOnSalesAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", DBNull.Value)
                        End If
                        command = command & ",TaxOnSalesAccountRef_ListID=@TaxOnSalesAccountRef_ListID"

                        If row.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", row.TaxOnSalesAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", DBNull.Value)
                        End If
                        command = command & ",TaxOnSalesAccountRef_FullName=@TaxOnSalesAccountRef_FullName"

                        If row.IsTaxOnTax <> "" Then
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(row.IsTaxOnTax))
                            command = command & ",IsTaxOnTax=@IsTaxOnTax"
                        End If


                        ' Custom fields are always written. An empty one becomes NULL and replaces
                        ' what was stored.
                        If row.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", row.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", DBNull.Value)

                        End If
                        command = command & ",CustomField1=@CustomField1"


                        If row.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", row.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", DBNull.Value)

                        End If
                        command = command & ",CustomField2=@CustomField2"


                        If row.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", row.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", DBNull.Value)

                        End If
                        command = command & ",CustomField3=@CustomField3"


                        If row.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", row.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", DBNull.Value)

                        End If
                        command = command & ",CustomField4=@CustomField4"


                        If row.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", row.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", DBNull.Value)

                        End If
                        command = command & ",CustomField5=@CustomField5"


                        If row.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", row.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", DBNull.Value)

                        End If
                        command = command & ",CustomField6=@CustomField6"

                        If row.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", row.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", DBNull.Value)

                        End If
                        command = command & ",CustomField7=@CustomField7"


                        If row.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", row.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", DBNull.Value)

                        End If
                        command = command & ",CustomField8=@CustomField8"


                        If row.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", row.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", DBNull.Value)

                        End If
                        command = command & ",CustomField9=@CustomField9"


                        If row.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", row.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", DBNull.Value)

                        End If
                        command = command & ",CustomField10=@CustomField10"


                        If row.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", row.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", DBNull.Value)

                        End If
                        command = command & ",CustomField11=@CustomField11"


                        If row.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", row.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", DBNull.Value)

                        End If
                        command = command & ",CustomField12=@CustomField12"


                        If row.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", row.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", DBNull.Value)

                        End If
                        command = command & ",CustomField13=@CustomField13"


                        If row.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", row.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", DBNull.Value)

                        End If
                        command = command & ",CustomField14=@CustomField14"


                        If row.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", row.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", DBNull.Value)

                        End If
                        command = command & ",CustomField15=@CustomField15"


                        ' Only written when present. An empty UserData leaves the stored value in
                        ' place.
                        If row.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", row.UserData)

                            command = command & ",UserData=@UserData"
                        End If

                        ' This strips the comma left when TimeCreated is empty. With TimeCreated
                        ' empty and Name set, "UPDATE vendor Set ,Name=@Name,..." becomes "UPDATE
                        ' vendor Set Name=@Name,...". When TimeCreated is present there is no such
                        ' comma and the text does not change. Commas elsewhere stay, because the
                        ' pattern includes the statement's opening words.
                        command = command.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")
                        ' This parameter and the WHERE clause are both added last, so the
                        ' positional binding pairs them. Any field added after this point would
                        ' take ListID's slot.
                        If row.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", row.ListID)

                            command = command & " WHERE ListID=@ListID"

                        End If
                        ' CommandText is assigned after the parameters. Only the relative order of
                        ' parameters and placeholders matters, not when the text is set.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' For a vendor with only ListID and Name set, the final text is "UPDATE
                        ' vendor Set Name=@Name,ClassRef_ListID=@ClassRef_ListID, ...
                        ' ,CustomField15=@CustomField15 WHERE ListID=@ListID". Name is first and
                        ' ListID last in the parameter collection.
                        .CommandText = command

                    End With

                    ' A failure here or in any conversion above goes to the Catch. gRowsUpdated is
                    ' not incremented, and this vendor's child counts are not added to the totals.
                    commandAccess.ExecuteNonQuery()

                    ' The command is disposed once the update has run. The next statement, for
                    ' this vendor or the next one, builds a new command object.
                    commandAccess.Dispose()
                    ' Counts statements run, not rows affected. The result of ExecuteNonQuery is
                    ' not checked.
                    gRowsUpdated = gRowsUpdated + 1


                Else


                    '****************************************************
                    '**   INSERT                               **
                    '****************************************************

                    SqlV = ""
                    SqlP = ""
                    ' The INSERT text is built from three parts: this prefix, the column list in
                    ' SqlV and the placeholder list in SqlP. They are joined only after every
                    ' field has been checked.
                    command = "INSERT INTO vendor ( "
                    ' A new command again, so its collection holds no parameter from the lookup or
                    ' from an earlier vendor.
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess

                        .Parameters.Clear()

                        ' ListID is the only column added without a leading comma; each later
                        ' column adds its own. On insert, empty fields are left out of the column
                        ' list altogether, so those columns take the table's default.
                        If row.ListID <> "" Then
                            ' ListID is added first on insert, while on update it is added last
                            ' for the WHERE clause. In both cases its parameter sits at the same
                            ' position as its placeholder.
                            .Parameters.AddWithValue("@ListID", row.ListID)
                            SqlV = SqlV & "ListID"
                            SqlP = SqlP & "@ListID"
                        End If

                        If row.TimeCreated <> "" Then

                            ' Dates are converted while the statement is being built, before
                            ' anything runs. Date text that does not parse throws here, and no row
                            ' is inserted for the vendor.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(row.TimeCreated))
                            SqlV = SqlV & ",TimeCreated"
                            SqlP = SqlP & ",@TimeCreated"
                        End If

                        If row.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(row.TimeModified))
                            SqlV = SqlV & ",TimeModified"
                            SqlP = SqlP & ",@TimeModified"
                        End If

                        If row.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", row.EditSequence)
                            SqlV = SqlV & ",EditSequence"
                            SqlP = SqlP & ",@EditSequence"
                        End If

                        If row.Name <> "" Then
                            .Parameters.AddWithValue("@Name", row.Name)
                            SqlV = SqlV & ",Name"
                            SqlP = SqlP & ",@Name"
                        End If

                        If row.IsActive <> "" Then
                            ' Flags are converted exactly as on update, so the same text is
                            ' accepted or rejected in both branches.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(row.IsActive))
                            SqlV = SqlV & ",IsActive"
                            SqlP = SqlP & ",@IsActive"
                        End If

                        ' On insert, an empty reference field is omitted rather than written as
                        ' DBNull.Value. Compare the update branch, where the same field is always
                        ' set.
                        If row.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", row.ClassRef_ListID)
                            SqlV = SqlV & ",ClassRef_ListID"
                            SqlP = SqlP & ",@ClassRef_ListID"
                        End If

                        If row.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", row.ClassRef_FullName)
                            SqlV = SqlV & ",ClassRef_FullName"
                            SqlP = SqlP & ",@ClassRef_FullName"
                        End If

                        If row.IsTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(row.IsTaxAgency))
                            SqlV = SqlV & ",IsTaxAgency"
                            SqlP = SqlP & ",@IsTaxAgency"
                        End If

                        If row.CompanyName <> "" Then
                            ' An empty CompanyName is left out of the column list here, whereas
                            ' the update writes NULL. A new row gets whatever the table supplies
                            ' for a column that is not listed.
                            .Parameters.AddWithValue("@CompanyName", row.CompanyName)
                            SqlV = SqlV & ",CompanyName"
                            SqlP = SqlP & ",@CompanyName"
                        End If

                        If row.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", row.Salutation)
                            SqlV = SqlV & ",Salutation"
                            SqlP = SqlP & ",@Salutation"
                        End If

                        If row.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", row.FirstName)
                            SqlV = SqlV & ",FirstName"
                            SqlP = SqlP & ",@FirstName"
                        End If

                        If row.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", row.MiddleName)
                            SqlV = SqlV & ",MiddleName"
                            SqlP = SqlP & ",@MiddleName"
                        End If

                        If row.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", row.LastName)
                            SqlV = SqlV & ",LastName"
                            SqlP = SqlP & ",@LastName"
                        End If

                        If row.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", row.JobTitle)
                            SqlV = SqlV & ",JobTitle"
                            SqlP = SqlP & ",@JobTitle"
                        End If

                        If row.VendorAddress_Addr1 <> "" Then
                            ' Each vendor address column is listed only when the record has a
                            ' value for it.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", row.VendorAddress_Addr1)
                            SqlV = SqlV & ",VendorAddress_Addr1"
                            SqlP = SqlP & ",@VendorAddress_Addr1"
                        End If

                        If row.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", row.VendorAddress_Addr2)
                            SqlV = SqlV & ",VendorAddress_Addr2"
                            SqlP = SqlP & ",@VendorAddress_Addr2"
                        End If

                        If row.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", row.VendorAddress_Addr3)
                            SqlV = SqlV & ",VendorAddress_Addr3"
                            SqlP = SqlP & ",@VendorAddress_Addr3"
                        End If


                        If row.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", row.VendorAddress_Addr4)
                            SqlV = SqlV & ",VendorAddress_Addr4"
                            SqlP = SqlP & ",@VendorAddress_Addr4"
                        End If

                        If row.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", row.VendorAddress_Addr5)
                            SqlV = SqlV & ",VendorAddress_Addr5"
                            SqlP = SqlP & ",@VendorAddress_Addr5"
                        End If

                        If row.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", row.VendorAddress_City)
                            SqlV = SqlV & ",VendorAddress_City"
                            SqlP = SqlP & ",@VendorAddress_City"
                        End If

                        If row.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", row.VendorAddress_State)
                            SqlV = SqlV & ",VendorAddress_State"
                            SqlP = SqlP & ",@VendorAddress_State"
                        End If

                        If row.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", row.VendorAddress_PostalCode)
                            SqlV = SqlV & ",VendorAddress_PostalCode"
                            SqlP = SqlP & ",@VendorAddress_PostalCode"
                        End If

                        If row.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", row.VendorAddress_Country)
                            SqlV = SqlV & ",VendorAddress_Country"
                            SqlP = SqlP & ",@VendorAddress_Country"
                        End If

                        If row.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", row.VendorAddress_Note)
                            SqlV = SqlV & ",VendorAddress_Note"
                            SqlP = SqlP & ",@VendorAddress_Note"
                        End If

                        If row.ShipAddress_Addr1 <> "" Then
                            ' Ship address columns are added under the same rule as the vendor
                            ' address: only when present.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", row.ShipAddress_Addr1)
                            SqlV = SqlV & ",ShipAddress_Addr1"
                            SqlP = SqlP & ",@ShipAddress_Addr1"
                        End If

                        If row.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", row.ShipAddress_Addr2)
                            SqlV = SqlV & ",ShipAddress_Addr2"
                            SqlP = SqlP & ",@ShipAddress_Addr2"
                        End If

                        If row.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", row.ShipAddress_Addr3)
                            SqlV = SqlV & ",ShipAddress_Addr3"
                            SqlP = SqlP & ",@ShipAddress_Addr3"
                        End If

                        If row.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", row.ShipAddress_Addr4)
                            SqlV = SqlV & ",ShipAddress_Addr4"
                            SqlP = SqlP & ",@ShipAddress_Addr4"
                        End If

                        If row.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", row.ShipAddress_Addr5)
                            SqlV = SqlV & ",ShipAddress_Addr5"
                            SqlP = SqlP & ",@ShipAddress_Addr5"
                        End If

                        If row.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", row.ShipAddress_City)
                            SqlV = SqlV & ",ShipAddress_City"
                            SqlP = SqlP & ",@ShipAddress_City"
                        End If

                        If row.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", row.ShipAddress_State)
                            SqlV = SqlV & ",ShipAddress_State"
                            SqlP = SqlP & ",@ShipAddress_State"
                        End If

                        If row.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", row.ShipAddress_PostalCode)
                            SqlV = SqlV & ",ShipAddress_PostalCode"
                            SqlP = SqlP & ",@ShipAddress_PostalCode"
                        End If

                        If row.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", row.ShipAddress_Country)
                            SqlV = SqlV & ",ShipAddress_Country"
                            SqlP = SqlP & ",@ShipAddress_Country"
                        End If

                        If row.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", row.ShipAddress_Note)
                            SqlV = SqlV & ",ShipAddress_Note"
                            SqlP = SqlP & ",@ShipAddress_Note"
                        End If

                        If row.Phone <> "" Then
                            ' The phone columns are stored as the text given and are omitted when
                            ' empty.
                            .Parameters.AddWithValue("@Phone", row.Phone)
                            SqlV = SqlV & ",Phone"
                            SqlP = SqlP & ",@Phone"
                        End If

                        If row.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", row.Mobile)
                            SqlV = SqlV & ",Mobile"
                            SqlP = SqlP & ",@Mobile"
                        End If

                        If row.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", row.Pager)
                            SqlV = SqlV & ",Pager"
                            SqlP = SqlP & ",@Pager"
                        End If

                        If row.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", row.AltPhone)
                            SqlV = SqlV & ",AltPhone"
                            SqlP = SqlP & ",@AltPhone"
                        End If

                        If row.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", row.Fax)
                            SqlV = SqlV & ",Fax"
                            SqlP = SqlP & ",@Fax"
                        End If

                        If row.Email <> "" Then
                            .Parameters.AddWithValue("@Email", row.Email)
                            SqlV = SqlV & ",Email"
                            SqlP = SqlP & ",@Email"
                        End If

                        If row.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", row.Cc)
                            SqlV = SqlV & ",Cc"
                            SqlP = SqlP & ",@Cc"
                        End If

                        If row.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", row.Contact)
                            SqlV = SqlV & ",Contact"
                            SqlP = SqlP & ",@Contact"
                        End If

                        If row.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", row.AltContact)
                            SqlV = SqlV & ",AltContact"
                            SqlP = SqlP & ",@AltContact"
                        End If

                        If row.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", row.NameOnCheck)
                            SqlV = SqlV & ",NameOnCheck"
                            SqlP = SqlP & ",@NameOnCheck"
                        End If

                        If row.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", row.AccountNumber)
                            SqlV = SqlV & ",AccountNumber"
                            SqlP = SqlP & ",@AccountNumber"
                        End If

                        If row.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", row.Notes)
                            SqlV = SqlV & ",Notes"
                            SqlP = SqlP & ",@Notes"
                        End If

                        If row.VendorTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", row.VendorTypeRef_ListID)
                            SqlV = SqlV & ",VendorTypeRef_ListID"
                            SqlP = SqlP & ",@VendorTypeRef_ListID"
                        End If

                        If row.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", row.VendorTypeRef_FullName)
                            SqlV = SqlV & ",VendorTypeRef_FullName"
                            SqlP = SqlP & ",@VendorTypeRef_FullName"
                        End If

                        If row.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", row.TermsRef_ListID)
                            SqlV = SqlV & ",TermsRef_ListID"
                            SqlP = SqlP & ",@TermsRef_ListID"
                        End If

                        If row.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", row.TermsRef_FullName)
                            SqlV = SqlV & ",TermsRef_FullName"
                            SqlP = SqlP & ",@TermsRef_FullName"
                        End If

                        If row.CreditLimit <> "" Then
                            ' CreditLimit is parsed as Decimal with the current culture, as on
                            ' update. Text that does not parse ends this vendor's insert before it
                            ' runs.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(row.CreditLimit))
                            SqlV = SqlV & ",CreditLimit"
                            SqlP = SqlP & ",@CreditLimit"
                        End If

                        If row.VendorTaxIdent <> "" Then
                            .Parameters.AddWithValue("@VendorTaxIdent", row.VendorTaxIdent)
                            SqlV = SqlV & ",VendorTaxIdent"
                            SqlP = SqlP & ",@VendorTaxIdent"
                        End If

                        If row.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(row.IsVendorEligibleFor1099))
                            SqlV = SqlV & ",IsVendorEligibleFor1099"
                            SqlP = SqlP & ",@IsVendorEligibleFor1099"
                        End If

                        If row.Balance <> "" Then
                            ' Balance is listed only when present and follows the same parsing
                            ' rule as CreditLimit.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(row.Balance))
                            SqlV = SqlV & ",Balance"
                            SqlP = SqlP & ",@Balance"
                        End If

                        If row.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", row.BillingRateRef_ListID)
                            SqlV = SqlV & ",BillingRateRef_ListID"
                            SqlP = SqlP & ",@BillingRateRef_ListID"
                        End If

                        If row.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", row.BillingRateRef_FullName)
                            SqlV = SqlV & ",BillingRateRef_FullName"
                            SqlP = SqlP & ",@BillingRateRef_FullName"
                        End If

                        If row.ExternalGUID <> "" Then
                            ' ExternalGUID is stored as the text given. Its format is not checked
                            ' here.
                            .Parameters.AddWithValue("@ExternalGUID", row.ExternalGUID)
                            SqlV = SqlV & ",ExternalGUID"
                            SqlP = SqlP & ",@ExternalGUID"
                        End If

                        If row.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", row.SalesTaxCodeRef_ListID)
                            SqlV = SqlV & ",SalesTaxCodeRef_ListID"
                            SqlP = SqlP & ",@SalesTaxCodeRef_ListID"
                        End If

                        If row.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", row.SalesTaxCodeRef_FullName)
                            SqlV = SqlV & ",SalesTaxCodeRef_FullName"
                            SqlP = SqlP & ",@SalesTaxCodeRef_FullName"
                        End If


                        If row.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is converted with the current culture, like the
                            ' other dates in this statement.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(row.OpenBalanceDate))
                            SqlV = SqlV & ",OpenBalanceDate"
                            SqlP = SqlP & ",@OpenBalanceDate"
                        End If


                        If row.CurrencyRef_ListID <> "" Then
                            ' Reference pairs on insert list only the halves that have a value.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", row.CurrencyRef_ListID)
                            SqlV = SqlV & ",CurrencyRef_ListID"
                            SqlP = SqlP & ",@CurrencyRef_ListID"
                        End If

                        If row.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", row.CurrencyRef_FullName)
                            SqlV = SqlV & ",CurrencyRef_FullName"
                            SqlP = SqlP & ",@CurrencyRef_FullName"
                        End If

                        If row.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", row.SalesTaxCountry)
                            SqlV = SqlV & ",SalesTaxCountry"
                            SqlP = SqlP & ",@SalesTaxCountry"
                        End If

                        If row.IsSalesTaxAgency <> "" Then
                            ' The sales tax flags are converted with Convert.ToBoolean, so text
                            ' other than True or False ends the vendor's insert.
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(row.IsSalesTaxAgency))
                            SqlV = SqlV & ",IsSalesTaxAgency"
                            SqlP = SqlP & ",@IsSalesTaxAgency"
                        End If

                        If row.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", row.SalesTaxReturnRef_ListID)
                            SqlV = SqlV & ",SalesTaxReturnRef_ListID"
                            SqlP = SqlP & ",@SalesTaxReturnRef_ListID"
                        End If

                        If row.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", row.SalesTaxReturnRef_FullName)
                            SqlV = SqlV & ",SalesTaxReturnRef_FullName"
                            SqlP = SqlP & ",@SalesTaxReturnRef_FullName"
                        End If

                        If row.TaxRegistrationNumber <> "" Then
                            ' TaxRegistrationNumber and ReportingPeriod are listed as text only
                            ' when present.
                            .Parameters.AddWithValue("@TaxRegistrationNumber", row.TaxRegistrationNumber)
                            SqlV = SqlV & ",TaxRegistrationNumber"
                            SqlP = SqlP & ",@TaxRegistrationNumber"
                        End If

                        If row.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", row.ReportingPeriod)
                            SqlV = SqlV & ",ReportingPeriod"
                            SqlP = SqlP & ",@ReportingPeriod"
                        End If

                        If row.IsTaxTrackedOnPurchases <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(row.IsTaxTrackedOnPurchases))
                            SqlV = SqlV & ",IsTaxTrackedOnPurchases"
                            SqlP = SqlP & ",@IsTaxTrackedOnPurchases"
                        End If

                        If row.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", row.TaxOnPurchasesAccountRef_ListID)
                            SqlV = SqlV & ",TaxOnPurchasesAccountRef_ListID"
                            SqlP = SqlP & ",@TaxOnPurchasesAccountRef_ListID"
                        End If

                        If row.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", row.TaxOnPurchasesAccountRef_FullName)
                            SqlV = SqlV & ",TaxOnPurchasesAccountRef_FullName"
                            SqlP = SqlP & ",@TaxOnPurchasesAccountRef_FullName"
                        End If

                        If row.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(row.IsTaxTrackedOnSales))
                            SqlV = SqlV & ",IsTaxTrackedOnSales"
                            SqlP = SqlP & ",@IsTaxTrackedOnSales"
                        End If

                        If row.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", row.TaxOnSalesAccountRef_ListID)
                            SqlV = SqlV & ",TaxOnSalesAccountRef_ListID"
                            SqlP = SqlP & ",@TaxOnSalesAccountRef_ListID"
                        End If

                        If row.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", row.TaxOnSalesAccountRef_FullName)
                            SqlV = SqlV & ",TaxOnSalesAccountRef_FullName"
                            SqlP = SqlP & ",@TaxOnSalesAccountRef_FullName"
                        End If

                        If row.IsTaxOnTax <> "" Then
                            ' IsTaxOnTax is the last optional field before the custom fields,
                            ' which are always listed.
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(row.IsTaxOnTax))
                            SqlV = SqlV & ",IsTaxOnTax"
                            SqlP = SqlP & ",@IsTaxOnTax"
                        End If


                        ' As in the update, custom fields are always in the column list and become
                        ' NULL when empty. So every insert has at least 15 columns.
                        If row.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", row.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", DBNull.Value)
                        End If
                        ' The column name and placeholder are appended outside the If, as in the
                        ' update. Each of the fifteen custom fields always takes one column slot
                        ' and one parameter, whichever branch ran.
                        SqlV = SqlV & ",CustomField1"
                        SqlP = SqlP & ",@CustomField1"


                        If row.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", row.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField2"
                        SqlP = SqlP & ",@CustomField2"


                        If row.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", row.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField3"
                        SqlP = SqlP & ",@CustomField3"


                        If row.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", row.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField4"
                        SqlP = SqlP & ",@CustomField4"


                        If row.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", row.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField5"
                        SqlP = SqlP & ",@CustomField5"


                        If row.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", row.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField6"
                        SqlP = SqlP & ",@CustomField6"


                        If row.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", row.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField7"
                        SqlP = SqlP & ",@CustomField7"


                        If row.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", row.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField8"
                        SqlP = SqlP & ",@CustomField8"


                        If row.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", row.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField9"
                        SqlP = SqlP & ",@CustomField9"


                        If row.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", row.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField10"
                        SqlP = SqlP & ",@CustomField10"


                        If row.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", row.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField11"
                        SqlP = SqlP & ",@CustomField11"


                        If row.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", row.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField12"
                        SqlP = SqlP & ",@CustomField12"


                        If row.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", row.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField13"
                        SqlP = SqlP & ",@CustomField13"


                        If row.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", row.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField14"
                        SqlP = SqlP & ",@CustomField14"


                        If row.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", row.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", DBNull.Value)
                        End If
                        SqlV = SqlV & ",CustomField15"
                        SqlP = SqlP & ",@CustomField15"


                        If row.UserData <> "" Then
                            ' UserData is the last column and is listed only when present, so an
                            ' empty one leaves the column to the table's handling of unlisted
                            ' columns.
                            .Parameters.AddWithValue("@UserData", row.UserData)
                            SqlV = SqlV & ",UserData"
                            SqlP = SqlP & ",@UserData"
                        End If


                        ' Column names and placeholders are built in step with the parameters.
                        ' With ListID, Name and no other optional field set, this gives 17
                        ' columns: ListID, Name and CustomField1 to CustomField15. The 17
                        ' placeholders and 17 parameters follow in that same order.
                        command = command & SqlV & " ) VALUES ( " & SqlP & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' CommandText is set after the parameters. Only the matching order of
                        ' placeholders and parameters matters for binding.
                        .CommandText = command
                    End With

                    ' Any error the provider reports, such as a column name the table lacks, goes
                    ' to the Catch, and gRowsAdded stays unchanged for this vendor.
                    commandAccess.ExecuteNonQuery()

                    ' The next line adds one to gRowsAdded. The RecordEvent that follows then
                    ' reports the sum of both counters. Entering with both at 0, with three
                    ' vendors and the second failing, it is raised with 1 after the first vendor
                    ' and 2 after the third, and never with 3.
                    commandAccess.Dispose()
                    ' Counted only once the insert has run without throwing.
                    gRowsAdded = gRowsAdded + 1


                End If

                ' Reported only after a successful write. gRowsAdded and gRowsUpdated are not
                ' reset in this method, so the position continues from whatever they held on
                ' entry.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' Reached only when the parent write succeeded, so child items of a failed vendor
                ' are not in these totals. Those items are still processed by the child phases,
                ' which walk the whole list.
                totalContact = totalContact + row.additionalContactList.Count
                ' If vendors carry 2 and 4 notes, totalNotes is 6. If the second vendor's write
                ' fails, totalNotes stays at 2, although its 4 notes are still tried in the notes
                ' phase.
                totalNotes = totalNotes + row.AdditionalNotesRetList.Count
                totalCContact = totalCContact + row.contactsRetList.Count
                totalPrefill = totalPrefill + row.prefillAccountRetList.Count

            Catch ex As Exception
                ' The log carries the SQL text built so far, but not the parameter values. The
                ' loop then moves on to the next vendor.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & row.ListID & ". " & command & " " & ex.Message, gMyName, False)
                ' Recorded under TableNameQB, the same name used for the child-table failures
                ' below.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try

        Next

        '*********************     Additional Contact    ************************************
        '**********************************************************************************

        If gSupportSubTablesPopulate Then
            ' The child phases run only after every vendor has been tried, one table at a time
            ' over the full list. Each phase includes vendors whose own write failed above.
            For Each row As Vendor In _vendorList

                ' A vendor with an empty list only has its stored rows deleted, in the Else
                ' branch below.
                If row.additionalContactList.Count > 0 Then

                    ' This Try covers one vendor's additional contacts. A failure stops only the
                    ' rest of this vendor's list, and the loop goes on with the next vendor.
                    Try

                        ' The same status is raised again after the delete and the
                        ' ChildTableEvent, so listeners see it twice for each vendor that has
                        ' additional contacts.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' Cancellation is checked only for vendors that have additional contacts,
                        ' once per vendor rather than per child row.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the ContactsRet, AdditionalNotesRet and
                            ' PrefillAccountRef phases for every vendor, while the additional
                            ' contacts already written in this phase stay.
                            Exit Sub
                        End If

                        '   Delete prior records:

                        DeleteChildRecordFromDB("additionalcontactret", row.ListID)

                        ' Paired with the empty-name call after the inserts. If an insert throws,
                        ' that closing call is skipped.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        ' This is raised after ChildTableEvent, so a listener has the table name
                        ' before the status repeats.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        '****************************************************
                        '**   INSERT ContactRef                              **
                        '****************************************************

                        Dim childCount As Long = 0
                        ' childCount restarts at 1 for each vendor, while the total passed with it
                        ' spans all vendors.
                        For Each orow In row.additionalContactList
                            ' childCount counts the items of this vendor's list, starting from 1
                            ' for the first.
                            childCount += 1
                            ' With totalContact = 5 from vendors holding 3 and 2 contacts, the
                            ' events are (1,5), (2,5), (3,5) for the first and then (1,5), (2,5)
                            ' for the second. The first argument never reaches the total across
                            ' vendors.
                            RaiseEvent ChildRecordEvent(childCount, totalContact)
                            ' Both lists are cleared for each child row, so every insert has its
                            ' own column set.
                            SqlV = ""
                            SqlP = ""
                            ' The table name is fixed text. Only the column list changes from row
                            ' to row.
                            command = "INSERT INTO additionalcontactret ( "
                            ' Each child row gets its own command, so parameters from the previous
                            ' row are not carried over.
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess

                                .Parameters.Clear()

                                ' ContactName is the only column without a leading comma; each
                                ' later column adds its own.
                                If orow.ContactName <> "" Then
                                    ' ContactName and ContactValue are stored as text. Each is
                                    ' listed only when it has a value.
                                    .Parameters.AddWithValue("@ContactName", orow.ContactName)
                                    SqlV = SqlV & "ContactName"
                                    SqlP = SqlP & "@ContactName"
                                End If

                                If orow.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", orow.ContactValue)
                                    SqlV = SqlV & ",ContactValue"
                                    SqlP = SqlP & ",@ContactValue"
                                End If

                                ' PARENT_IDKEY is taken from the child object as given. This
                                ' method does not set it from the vendor's ListID.
                                If orow.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", orow.PARENT_IDKEY)
                                    SqlV = SqlV & ",PARENT_IDKEY"
                                    SqlP = SqlP & ",@PARENT_IDKEY"
                                End If

                                ' -1 marks "no sequence number", and the column is then left out.
                                ' Any other value is passed in its string form.
                                If orow.SeqNum <> -1 Then
                                    ' SeqNum 0 is passed as "0" and 2 as "2". Only -1 leaves the
                                    ' column out.
                                    .Parameters.AddWithValue("@SeqNum", orow.SeqNum.ToString)
                                    SqlV = SqlV & ",SeqNum"
                                    SqlP = SqlP & ",@SeqNum"
                                End If

                                ' With all four fields set and SeqNum 2, this gives "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum )", with the
                                ' parameters in that order.
                                command = command & SqlV & " ) VALUES ( " & SqlP & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = command
                            End With

                            ' If this throws, the remaining additional contacts of this vendor are
                            ' not written, while the delete above has already run. The next vendor
                            ' is still processed.
                            commandAccess.ExecuteNonQuery()

                            ' The command is disposed after a successful insert, and the next row
                            ' builds its own.
                            commandAccess.Dispose()

                        Next

                        ' The empty name closes the ChildTableEvent opened before the inserts. It
                        ' is raised once per vendor, after all of that vendor's additional
                        ' contacts.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' Logged under the parent vendor's ListID, with the SQL of the child
                        ' insert that was being built.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & row.ListID & ". " & command & " " & ex.Message, gMyName, False)
                        ' Every Catch in this method passes the same TableNameQB and text to
                        ' NewError, so the entries differ only by the exception message.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try

                Else

                    ' A vendor whose list is empty still gets the delete call, keyed by its own
                    ' ListID, and no insert follows.
                    DeleteChildRecordFromDB("additionalcontactret", row.ListID)

                End If

            Next
        End If

        '*********************     ContactsRet    ************************************
        '**********************************************************************************

        If gSupportSubTablesPopulate Then
            ' This phase also writes the nested additional contacts of each contact, into the same
            ' additionalcontactret table used by the phase above.
            For Each row As Vendor In _vendorList

                ' Only vendors with at least one contact enter the insert path. The others go to
                ' the Else branch below.
                If row.contactsRetList.Count > 0 Then

                    ' One Try per vendor covers its contacts and every nested additional contact.
                    ' The first failure ends the vendor's whole contact set.
                    Try

                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        ' Cancelling here leaves the notes and prefill phases untouched for every
                        ' vendor. Contacts written for earlier vendors stay.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        '   Delete prior records:
                        DeleteChildRecordFromDB("contactsret", row.ListID)

                        ' The nested additional contacts inserted below raise no ChildTableEvent
                        ' of their own, so listeners see only ContactsRet during this phase.
                        RaiseEvent ChildTableEvent("ContactsRet")
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        '****************************************************
                        '**   INSERT ContactsRet                              **
                        '****************************************************

                        Dim childCount As Long = 0
                        ' The per-vendor progress counts contacts only. The nested additional
                        ' contacts below raise no progress event.
                        For Each orow In row.contactsRetList
                            childCount += 1
                            ' The second argument is totalCContact, which counts contact records
                            ' only, so the nested additional contacts below do not move this
                            ' count.
                            RaiseEvent ChildRecordEvent(childCount, totalCContact)
                            SqlV = ""
                            SqlP = ""
                            ' Each contact becomes one row in contactsret, built from the fields
                            ' that have a value.
                            command = "INSERT INTO contactsret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess

                                .Parameters.Clear()

                                ' This is the contact's own ListID. It is also passed as the key
                                ' to the nested delete below.
                                If orow.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", orow.ListID)
                                    SqlV = SqlV & "ListID"
                                    SqlP = SqlP & "@ListID"
                                End If

                                If orow.TimeCreated <> "" Then
                                    ' TimeCreated and TimeModified are converted with the current
                                    ' culture. Bad text stops this vendor's remaining contacts and
                                    ' their nested rows.
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(orow.TimeCreated))
                                    SqlV = SqlV & ",TimeCreated"
                                    SqlP = SqlP & ",@TimeCreated"
                                End If

                                If orow.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(orow.TimeModified))
                                    SqlV = SqlV & ",TimeModified"
                                    SqlP = SqlP & ",@TimeModified"
                                End If

                                If orow.EditSequence <> "" Then
                                    .Parameters.AddWithValue("@EditSequence", orow.EditSequence)
                                    SqlV = SqlV & ",EditSequence"
                                    SqlP = SqlP & ",@EditSequence"
                                End If

                                If orow.Contact <> "" Then
                                    ' Contact, the name fields and JobTitle are stored as text
                                    ' when present.
                                    .Parameters.AddWithValue("@Contact", orow.Contact)
                                    SqlV = SqlV & ",Contact"
                                    SqlP = SqlP & ",@Contact"
                                End If

                                If orow.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", orow.Salutation)
                                    SqlV = SqlV & ",Salutation"
                                    SqlP = SqlP & ",@Salutation"
                                End If

                                If orow.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", orow.FirstName)
                                    SqlV = SqlV & ",FirstName"
                                    SqlP = SqlP & ",@FirstName"
                                End If

                                If orow.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", orow.MiddleName)
                                    SqlV = SqlV & ",MiddleName"
                                    SqlP = SqlP & ",@MiddleName"
                                End If

                                If orow.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", orow.LastName)
                                    SqlV = SqlV & ",LastName"
                                    SqlP = SqlP & ",@LastName"
                                End If

                                If orow.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", orow.JobTitle)
                                    SqlV = SqlV & ",JobTitle"
                                    SqlP = SqlP & ",@JobTitle"
                                End If

                                If orow.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the contact object as given. This
                                    ' method does not set it from the vendor.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", orow.PARENT_IDKEY)
                                    SqlV = SqlV & ",PARENT_IDKEY"
                                    SqlP = SqlP & ",@PARENT_IDKEY"
                                End If

                                If orow.SeqNum <> -1 Then
                                    ' SeqNum uses the same -1 marker as the other child tables and
                                    ' is otherwise passed as its string form.
                                    .Parameters.AddWithValue("@SeqNum", orow.SeqNum.ToString)
                                    SqlV = SqlV & ",SeqNum"
                                    SqlP = SqlP & ",@SeqNum"
                                End If

                                ' The column and placeholder lists are joined here, as in the
                                ' other child inserts.
                                command = command & SqlV & " ) VALUES ( " & SqlP & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = command
                            End With

                            ' The contact row goes in before its nested additional contacts, so a
                            ' failure in a nested insert leaves this contact row already written.
                            commandAccess.ExecuteNonQuery()

                            ' The command is disposed before the shared variable is reused for the
                            ' nested inserts.
                            commandAccess.Dispose()

                            ' *****    AdditionalContactRef

                            '   Delete prior records:
                            DeleteChildRecordFromDB("additionalcontactret", orow.ListID)

                            ' The delete above runs for every contact, even one with no additional
                            ' contacts, and is keyed by the contact's ListID rather than the
                            ' vendor's. A failure anywhere inside this loop stops the rest of the
                            ' vendor's contacts.
                            For Each crow In orow.additionalContactList

                                ' The nested rows reuse SqlV, SqlP and command. After a nested
                                ' failure, the Catch logs the nested statement.
                                SqlV = ""
                                SqlP = ""
                                ' The nested contacts go to the same additionalcontactret table
                                ' written in the first child phase.
                                command = "INSERT INTO additionalcontactret ( "
                                commandAccess = New OleDb.OleDbCommand
                                With commandAccess

                                    .Parameters.Clear()

                                    ' The nested fields follow the same rules as the vendor-level
                                    ' additional contacts: text when present, otherwise left out.
                                    If crow.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", crow.ContactName)
                                        SqlV = SqlV & "ContactName"
                                        SqlP = SqlP & "@ContactName"
                                    End If

                                    If crow.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", crow.ContactValue)
                                        SqlV = SqlV & ",ContactValue"
                                        SqlP = SqlP & ",@ContactValue"
                                    End If

                                    If crow.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY is taken from the nested object as given,
                                        ' not from the contact's ListID used for the delete above.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", crow.PARENT_IDKEY)
                                        SqlV = SqlV & ",PARENT_IDKEY"
                                        SqlP = SqlP & ",@PARENT_IDKEY"
                                    End If

                                    ' SeqNum -1 leaves the column out, as in every child table.
                                    If crow.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", crow.SeqNum.ToString)
                                        SqlV = SqlV & ",SeqNum"
                                        SqlP = SqlP & ",@SeqNum"
                                    End If

                                    ' The statement has the same shape as the vendor-level
                                    ' additional contact insert.
                                    command = command & SqlV & " ) VALUES ( " & SqlP & " )"

                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = command
                                End With

                                ' A failure here goes to the vendor-level Catch, ending this
                                ' contact's remaining nested rows and all later contacts of the
                                ' vendor.
                                commandAccess.ExecuteNonQuery()

                                commandAccess.Dispose()

                            Next

                        Next

                        ' This closes the ContactsRet table event once all of the vendor's
                        ' contacts and nested rows are written.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log shows the vendor's ListID even when the failing row was a nested
                        ' additional contact.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & row.ListID & ". " & command & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try

                Else

                    ' A vendor with no contacts still gets the contactsret delete call. The nested
                    ' additionalcontactret rows keyed by contact ListIDs are not touched here.
                    DeleteChildRecordFromDB("contactsret", row.ListID)

                End If

            Next
        End If

        '*********************      AdditionalNotesRet    ************************************
        '**********************************************************************************

        If gSupportSubTablesPopulate Then

            ' Same pattern as the phases above: delete by the vendor's ListID, then insert every
            ' note in list order.
            For Each row As Vendor In _vendorList

                ' Only vendors with at least one note enter the insert path. The others go to the
                ' Else branch.
                If row.AdditionalNotesRetList.Count > 0 Then

                    Try

                        ' The same status text is raised again after the delete, as in the other
                        ' phases.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        ' Cancelling here skips the prefill phase for every vendor. Notes already
                        ' written for earlier vendors stay.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If


                        '   Delete prior records:
                        DeleteChildRecordFromDB("additionalnotesret", row.ListID)

                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        '****************************************************
                        '**   INSERT AdditionalNotesRet  **
                        '****************************************************

                        Dim childCount As Long = 0
                        ' Notes are inserted in list order, each with its own command.
                        For Each lRow In row.AdditionalNotesRetList
                            childCount += 1
                            ' The second argument is totalNotes, the sum over vendors whose own
                            ' write succeeded.
                            RaiseEvent ChildRecordEvent(childCount, totalNotes)
                            SqlV = ""
                            SqlP = ""
                            command = "INSERT INTO additionalnotesret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess

                                .Parameters.Clear()

                                ' NoteID is the first column and is passed as an Integer, not as
                                ' text.
                                If lRow.NoteID <> "" Then
                                    ' Integer.Parse takes plain digits with an optional sign.
                                    ' "1,000" throws FormatException, and a value beyond the Int32
                                    ' range such as "3000000000" throws OverflowException. Either
                                    ' one stops this vendor's remaining notes.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(lRow.NoteID))
                                    SqlV = SqlV & "NoteID"
                                    SqlP = SqlP & "@NoteID"
                                End If

                                If lRow.DateNote <> "" Then
                                    ' Parsed with the current culture; text that does not parse
                                    ' stops this vendor's remaining notes.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(lRow.DateNote))
                                    SqlV = SqlV & ",DateNote"
                                    SqlP = SqlP & ",@DateNote"
                                End If

                                ' Note text is stored as given when present.
                                If lRow.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", lRow.Notes)
                                    SqlV = SqlV & ",Notes"
                                    SqlP = SqlP & ",@Notes"
                                End If

                                ' PARENT_IDKEY is taken from the note object as given.
                                If lRow.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", lRow.PARENT_IDKEY)
                                    SqlV = SqlV & ",PARENT_IDKEY"
                                    SqlP = SqlP & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum -1 leaves the column out. Any other value is sent as its
                                ' string form.
                                If lRow.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", lRow.SeqNum.ToString)
                                    SqlV = SqlV & ",SeqNum"
                                    SqlP = SqlP & ",@SeqNum"
                                End If

                                ' For a note with NoteID, DateNote, Notes and PARENT_IDKEY set and
                                ' SeqNum -1, this gives four columns and four placeholders in that
                                ' order.
                                command = command & SqlV & " ) VALUES ( " & SqlP & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = command
                            End With

                            ' A failure stops this vendor's remaining notes and goes to the Catch.
                            ' The next vendor is still processed.
                            commandAccess.ExecuteNonQuery()

                            commandAccess.Dispose()

                        Next

                        ' This closes the AdditionalNotesRet table event for this vendor.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The log carries the vendor's ListID and the note statement being built.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & row.ListID & ". " & command & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try

                Else

                    ' A vendor with no notes still gets the delete call for additionalnotesret,
                    ' keyed by its ListID.
                    DeleteChildRecordFromDB("additionalnotesret", row.ListID)

                End If
            Next

        End If
        '*********************     PrefillAccountRef    ************************************
        '**********************************************************************************

        If gSupportSubTablesPopulate Then
            ' Last phase. A cancel raised earlier stops the run before any of these rows are
            ' touched.
            For Each row As Vendor In _vendorList

                ' Only vendors with at least one prefill account reach the delete and the inserts.
                If row.prefillAccountRetList.Count > 0 Then

                    Try

                        ' This status is raised before the cancel check, so a cancelled run still
                        ' shows it once.
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")

                        ' This is the last cancel check. Once a vendor passes it, its prefill
                        ' accounts are written without further checks.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        '   Delete prior records:

                        DeleteChildRecordFromDB("prefillaccountret", row.ListID)

                        ' The table event is raised after the delete and before the first insert,
                        ' as in the earlier phases.
                        RaiseEvent ChildTableEvent("PrefillAccountRef")
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")

                        '****************************************************
                        '**   INSERT PrefillAccountRef                              **
                        '****************************************************

                        Dim childCount As Long = 0
                        ' Prefill accounts are inserted in list order, one command per account.
                        For Each orow In row.prefillAccountRetList
                            childCount += 1
                            ' The second argument is totalPrefill, the sum over vendors whose own
                            ' write succeeded.
                            RaiseEvent ChildRecordEvent(childCount, totalPrefill)
                            SqlV = ""
                            SqlP = ""
                            command = "INSERT INTO prefillaccountret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess

                                .Parameters.Clear()

                                ' This ListID belongs to the account. The vendor link is carried
                                ' only by PARENT_IDKEY.
                                If orow.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", orow.ListID)
                                    SqlV = SqlV & "ListID"
                                    SqlP = SqlP & "@ListID"
                                End If

                                ' FullName is stored as text when present.
                                If orow.FullName <> "" Then
                                    .Parameters.AddWithValue("@FullName", orow.FullName)
                                    SqlV = SqlV & ",FullName"
                                    SqlP = SqlP & ",@FullName"
                                End If

                                ' PARENT_IDKEY comes from the account object as given.
                                If orow.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", orow.PARENT_IDKEY)
                                    SqlV = SqlV & ",PARENT_IDKEY"
                                    SqlP = SqlP & ",@PARENT_IDKEY"
                                End If

                                ' SeqNum -1 leaves the column out.
                                If orow.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", orow.SeqNum.ToString)
                                    SqlV = SqlV & ",SeqNum"
                                    SqlP = SqlP & ",@SeqNum"
                                End If

                                ' With ListID, FullName and PARENT_IDKEY set and SeqNum 1, this
                                ' gives four columns, ListID,FullName,PARENT_IDKEY,SeqNum, and
                                ' four parameters in that order.
                                command = command & SqlV & " ) VALUES ( " & SqlP & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = command
                            End With

                            ' The other prefill accounts of this vendor are written only if this
                            ' insert succeeds. A failure leaves the deleted set partly rebuilt.
                            commandAccess.ExecuteNonQuery()

                            ' The command is disposed after each successful insert.
                            commandAccess.Dispose()

                        Next

                        ' This closes the PrefillAccountRef table event for this vendor.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' This is logged under the vendor's ListID together with the prefill
                        ' statement being built, and the loop then moves on to the next vendor.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & row.ListID & ". " & command & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try

                End If

            Next
        End If

    End Sub

#End Region

End Class
