Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Vendors
#Region "Public Methods"
#Region "Populate Database"
#Region "SQLServer"
    ''' <summary>
    ''' Writes each vendor in _vendorList to the vendor table over oConnSQL. A vendor whose ListID
    ''' is already stored is updated, otherwise it is inserted. When gSupportSubTablesPopulate is
    ''' set, four further passes over the same list rewrite additional contacts, contacts, notes and
    ''' prefill accounts. oConnSQL must already be open, because nothing here opens it. No
    ''' transaction is opened, so every statement commits on its own. Rows written before a failure
    ''' or a cancel stay in the database. Each vendor's four child lists must not be Nothing,
    ''' because the child passes read .Count outside their Try blocks. A Nothing list there ends the
    ''' method with the exception.
    ''' </summary>
    Private Sub SQLServerPopulate(_vendorList As List(Of Vendor))
        ' This holds the statement currently being built. It is declared outside the loops so that
        ' each catch can log the last statement attempted. The logged text shows parameter names
        ' only, never their values.
        Dim SQLquery As String = ""
        ' SQLquerySuccess holds the UPDATE or INSERT text for the current vendor, and in the child
        ' passes it holds the current child INSERT. Every catch in this method logs this variable,
        ' not SQLquery. SQLquery serves only the existence lookup, so the log shows the write
        ' statement that was being built when the failure happened.
        Dim SQLquerySuccess As String = ""
        ' The two lists grow in step, one column name and one placeholder per field, so that the
        ' nth column receives the nth value.
        Dim sqlColumns As String = ""
        ' sqlValues is shared by the vendor INSERT and all four child passes. Each INSERT block
        ' clears it together with sqlColumns before building, and no block reads it after its own
        ' statement has been assembled.
        Dim sqlValues As String = ""
        ' rowCnt is declared outside the loop, so its value carries over into the next vendor
        ' whenever the lookup at the top of the loop is skipped.
        Dim rowCnt As Object = 0
        ' These are totals of child items across all vendors whose main row was written. For
        ' example, vendors with 2 and 3 notes give 5. They serve as the overall figure in
        ' ChildRecordEvent.
        Dim additionalContactCnt As Long = 0
        ' additionalNotesCnt becomes the second argument of ChildRecordEvent during the notes
        ' pass. It is complete by the end of the first loop, so every notes row reports against a
        ' total that no longer changes.
        Dim additionalNotesCnt As Long = 0
        ' contactsRetCnt counts the entries of each contactsRetList. For example, a vendor with 2
        ' contacts adds 2, however many additional contacts those contacts carry.
        Dim contactsRetCnt As Long = 0
        ' prefillAccountCnt is the figure reported during the prefill pass. Because the totals
        ' grow only for vendors whose main row was written, a pass can report a smaller total than
        ' it writes. For example, vendors with 3 and 2 accounts give a total of 3 when the second
        ' vendor's main row failed, yet 5 rows are inserted.
        Dim prefillAccountCnt As Long = 0

        '********************************************************************
        '************ Vendor tabel
        '********************************************************************
        '**************************************
        '************ Populate Base Table
        '***************************************'
        For Each Vendor In _vendorList
            ' Each vendor gets its own Try, so an exception from a parse, the lookup or the write
            ' ends only this vendor's turn, and the For Each continues with the next one. Exit Sub
            ' inside the Try leaves the method directly, without entering the catch.
            Try
                ' Cancellation is checked once per vendor, before any statement for it is sent.
                ' Vendors already written stay written, and none of the child passes run after a
                ' cancel in this loop.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so listeners learn of the cancel even
                    ' though the method returns nothing that would carry it.
                    RaiseEvent CancelEvent()
                    ' Leaving here skips the remaining vendors and all child passes at once, even
                    ' when gSupportSubTablesPopulate is set. gCancel is not reset in this method,
                    ' so it is still set when the method returns.
                    Exit Sub
                End If
                ' This is cleared first so that a failure during the existence check logs an empty
                ' statement rather than the previous vendor's text.
                SQLquerySuccess = ""
                ' The status text is raised once per vendor, before the lookup, so a listener
                ' receives it once for each vendor that gets past the cancel check.
                RaiseEvent StatusEvent("Sending to database: Vendor")
                ' The lookup runs when any one of the three conditions holds. When none holds, no
                ' query is sent and rowCnt keeps its value from the last lookup in this call, or 0
                ' if none has run yet. A value of 0 sends the vendor to the INSERT branch.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then 'only check vs existing records if we are appending data OR updating custom data
                    ' COUNT(*) returns exactly one row even when no vendor matches, so the result
                    ' is always a number rather than an empty result. The ListID travels as a
                    ' parameter, so its text is not spliced into the SQL.
                    SQLquery = "SELECT COUNT(*) FROM vendor WHERE ListID = @ListID"
                    ' The lookup command is bound to oConnSQL when it is constructed. The write
                    ' commands below receive their connection only after their text is built.
                    commandSQL = New SqlClient.SqlCommand(SQLquery, oConnSQL)
                    ' SqlClient does not send a parameter whose value is Nothing, and the query
                    ' then fails for the missing parameter. A Nothing ListID is therefore sent as
                    ' an empty string, and the lookup counts rows whose ListID is empty.
                    commandSQL.Parameters.AddWithValue("@ListID", If(Vendor.ListID, ""))
                    ' ExecuteScalar returns the first column of the first row, here the count. A
                    ' closed or broken connection makes it throw, and the catch then skips this
                    ' vendor without writing anything for it.
                    rowCnt = commandSQL.ExecuteScalar()
                End If
                ' COUNT(*) comes back as a boxed Integer, and this comparison is resolved at run
                ' time because rowCnt is an Object. A count of 0 inserts. Any count of 1 or more
                ' updates, so duplicate ListIDs in the table are all rewritten together.
                If rowCnt > 0 Then
                    ' The UPDATE treats fields in two ways. ClassRef, the name and address parts,
                    ' phones, the other Ref pairs except SalesTaxCodeRef, and the custom fields
                    ' are always assigned, so an empty source value overwrites the stored one with
                    ' NULL. TimeCreated, TimeModified, EditSequence, Name, every boolean,
                    ' CreditLimit, Balance, ExternalGUID, the SalesTaxCodeRef pair,
                    ' OpenBalanceDate and UserData are assigned only when non-empty, so an empty
                    ' source value leaves the stored value as it was.
                    SQLquerySuccess = "UPDATE vendor Set "
                    ' A fresh command is built for each vendor, so no parameter from the lookup or
                    ' from the previous vendor is carried into this statement.
                    commandSQL = New SqlClient.SqlCommand 'build new sql command
                    ' The With block attaches every parameter and clause below to this one
                    ' command. Each block adds a parameter and then names it in the text, so the
                    ' two spellings must match, or the server rejects the statement for an
                    ' undeclared variable.
                    With commandSQL
                        .Parameters.Clear()
                        ' This is the only SET clause written without a leading comma, and every
                        ' later clause adds its own. It therefore has to stay first; when
                        ' TimeCreated is empty, the comma left after "Set" is removed before the
                        ' WHERE is appended. The text is read with Convert.ToDateTime under the
                        ' current culture. Unparsable text throws FormatException before anything
                        ' runs, and the catch below then skips the whole vendor.
                        If Vendor.TimeCreated <> "" Then
                            ' The parsed DateTime is passed as a typed value, so SQL Server
                            ' receives a date rather than text. When TimeCreated is present, the
                            ' text starts as "UPDATE vendor Set TimeCreated =@TimeCreated" and
                            ' needs no later comma fix.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vendor.TimeCreated))
                            SQLquerySuccess = SQLquerySuccess + "TimeCreated =@TimeCreated"
                        End If
                        ' TimeModified, EditSequence and the other assigned-only-when-present
                        ' fields keep the stored value when the source is empty.
                        If Vendor.TimeModified <> "" Then
                            ' From here on, every clause begins with a comma. With TimeCreated
                            ' empty and TimeModified present, the text reads "UPDATE vendor Set
                            ' ,TimeModified=@TimeModified..." until the Replace before the WHERE
                            ' removes that comma.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vendor.TimeModified))
                            SQLquerySuccess = SQLquerySuccess + ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is sent as text, without parsing, so any non-empty value is
                        ' accepted at this point.
                        If Vendor.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vendor.EditSequence)
                            SQLquerySuccess = SQLquerySuccess + ",EditSequence=@EditSequence"
                        End If
                        ' VB's string <> treats Nothing the same as an empty string, so a Nothing
                        ' Name also leaves the stored Name in place instead of throwing. The same
                        ' holds for every <> "" test in this method.
                        If Vendor.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vendor.Name)
                            SQLquerySuccess = SQLquerySuccess + ",Name=@Name"
                        End If
                        ' IsActive and the other Is fields are sent as Boolean parameters, which
                        ' SQL Server receives as bit values.
                        If Vendor.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "true" or "false", in any letter
                            ' case. Text such as "1" or "yes" throws FormatException, and this
                            ' vendor is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vendor.IsActive))
                            SQLquerySuccess = SQLquerySuccess + ",IsActive=@IsActive"
                        End If
                        ' For every always-assigned field, both branches must add the parameter
                        ' under the same name. The SET clause after the If refers to that name
                        ' whichever branch ran.
                        If Vendor.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID starts the first group of always-assigned fields.
                            ' Whichever branch runs, exactly one @ClassRef_ListID parameter is
                            ' added, so the clause appended after the If always finds it.
                            .Parameters.AddWithValue("@ClassRef_ListID", Vendor.ClassRef_ListID)
                        Else
                            ' Convert.DBNull writes an explicit NULL. Passing Nothing here would
                            ' leave the parameter unsent, and the statement would fail for the
                            ' missing parameter.
                            .Parameters.AddWithValue("@ClassRef_ListID", Convert.DBNull)
                        End If
                        ' Because this clause is appended for every vendor, the SET list is never
                        ' empty, even when every assigned-only-when-present field before it is
                        ' empty.
                        SQLquerySuccess = SQLquerySuccess + ",ClassRef_ListID=@ClassRef_ListID"
                        ' The ListID and the FullName of a Ref pair are tested separately. For
                        ' example, a vendor with only a ClassRef_FullName writes that name and
                        ' sets ClassRef_ListID to NULL.
                        If Vendor.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", Vendor.ClassRef_FullName)
                        Else
                            .Parameters.AddWithValue("@ClassRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ClassRef_FullName=@ClassRef_FullName"
                        ' IsTaxAgency sits among always-assigned fields but is itself assigned
                        ' only when non-empty. An empty value therefore keeps the stored flag,
                        ' while the name fields around it are cleared.
                        If Vendor.IsTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(Vendor.IsTaxAgency))
                            SQLquerySuccess = SQLquerySuccess + ",IsTaxAgency=@IsTaxAgency"
                        End If
                        ' CompanyName through JobTitle are each cleared to NULL on their own when
                        ' empty. For example, sending only LastName clears CompanyName,
                        ' Salutation, FirstName, MiddleName and JobTitle.
                        If Vendor.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", Vendor.CompanyName)
                        Else
                            .Parameters.AddWithValue("@CompanyName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CompanyName=@CompanyName"
                        If Vendor.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", Vendor.Salutation)
                        Else
                            .Parameters.AddWithValue("@Salutation", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Salutation=@Salutation"
                        If Vendor.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", Vendor.FirstName)
                        Else
                            .Parameters.AddWithValue("@FirstName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",FirstName=@FirstName"
                        If Vendor.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", Vendor.MiddleName)
                        Else
                            .Parameters.AddWithValue("@MiddleName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",MiddleName=@MiddleName"
                        If Vendor.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", Vendor.LastName)
                        Else
                            .Parameters.AddWithValue("@LastName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",LastName=@LastName"
                        If Vendor.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", Vendor.JobTitle)
                        Else
                            .Parameters.AddWithValue("@JobTitle", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",JobTitle=@JobTitle"
                        ' The vendor address is written as ten separate columns. For example, an
                        ' address with only Addr1 and City set writes those two and sets Addr2 to
                        ' Addr5, State, PostalCode, Country and Note to NULL.
                        If Vendor.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Vendor.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        If Vendor.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Vendor.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        If Vendor.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Vendor.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        ' This line uses > instead of <>. Any non-empty string compares greater
                        ' than the empty string, and VB compares Nothing as if it were empty, so
                        ' the test behaves the same as the <> tests around it.
                        If Vendor.VendorAddress_Addr4 > "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Vendor.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        If Vendor.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Vendor.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        If Vendor.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", Vendor.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_City=@VendorAddress_City"
                        If Vendor.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", Vendor.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_State=@VendorAddress_State"
                        ' The postal code is sent as a string, so a value such as "01234" keeps
                        ' its leading zero.
                        If Vendor.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Vendor.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        If Vendor.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", Vendor.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Country=@VendorAddress_Country"
                        If Vendor.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", Vendor.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorAddress_Note=@VendorAddress_Note"
                        ' The ship address follows the same column-by-column pattern as the vendor
                        ' address. The two are independent, so an empty ship address clears only
                        ' the ShipAddress columns.
                        If Vendor.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Vendor.ShipAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        If Vendor.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Vendor.ShipAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        If Vendor.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Vendor.ShipAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        If Vendor.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Vendor.ShipAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        If Vendor.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Vendor.ShipAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        If Vendor.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", Vendor.ShipAddress_City)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_City", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_City=@ShipAddress_City"
                        If Vendor.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", Vendor.ShipAddress_State)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_State", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_State=@ShipAddress_State"
                        If Vendor.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Vendor.ShipAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        If Vendor.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", Vendor.ShipAddress_Country)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Country", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Country=@ShipAddress_Country"
                        If Vendor.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", Vendor.ShipAddress_Note)
                        Else
                            .Parameters.AddWithValue("@ShipAddress_Note", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ShipAddress_Note=@ShipAddress_Note"
                        ' Phone, Mobile, Pager, AltPhone, Fax, Email and Cc are stored as the text
                        ' received, with no format check, and each empty one becomes NULL.
                        If Vendor.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", Vendor.Phone)
                        Else
                            .Parameters.AddWithValue("@Phone", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Phone=@Phone"
                        If Vendor.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", Vendor.Mobile)
                        Else
                            .Parameters.AddWithValue("@Mobile", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Mobile=@Mobile"
                        If Vendor.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", Vendor.Pager)
                        Else
                            .Parameters.AddWithValue("@Pager", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Pager=@Pager"
                        If Vendor.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", Vendor.AltPhone)
                        Else
                            .Parameters.AddWithValue("@AltPhone", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",AltPhone=@AltPhone"
                        If Vendor.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", Vendor.Fax)
                        Else
                            .Parameters.AddWithValue("@Fax", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Fax=@Fax"
                        If Vendor.Email <> "" Then
                            .Parameters.AddWithValue("@Email", Vendor.Email)
                        Else
                            .Parameters.AddWithValue("@Email", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Email=@Email"
                        If Vendor.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", Vendor.Cc)
                        Else
                            .Parameters.AddWithValue("@Cc", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Cc=@Cc"
                        ' Contact and AltContact are text columns of the vendor row itself. The
                        ' contacts in contactsRetList go to the separate contactsret table in a
                        ' later pass and do not touch these two columns.
                        If Vendor.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", Vendor.Contact)
                        Else
                            .Parameters.AddWithValue("@Contact", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Contact=@Contact"
                        If Vendor.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", Vendor.AltContact)
                        Else
                            .Parameters.AddWithValue("@AltContact", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",AltContact=@AltContact"
                        ' NameOnCheck, AccountNumber and Notes follow the always-assigned rule.
                        ' For example, an update with an empty Notes clears the stored note text.
                        If Vendor.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", Vendor.NameOnCheck)
                        Else
                            .Parameters.AddWithValue("@NameOnCheck", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",NameOnCheck=@NameOnCheck"
                        If Vendor.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", Vendor.AccountNumber)
                        Else
                            .Parameters.AddWithValue("@AccountNumber", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",AccountNumber=@AccountNumber"
                        If Vendor.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", Vendor.Notes)
                        Else
                            .Parameters.AddWithValue("@Notes", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",Notes=@Notes"
                        ' Each Ref column here is written from its own field only. Nothing checks
                        ' that a ListID and the FullName sent with it belong together.
                        If Vendor.VendorTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", Vendor.VendorTypeRef_ListID)
                        Else
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorTypeRef_ListID=@VendorTypeRef_ListID"
                        If Vendor.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", Vendor.VendorTypeRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorTypeRef_FullName=@VendorTypeRef_FullName"
                        If Vendor.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", Vendor.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TermsRef_ListID=@TermsRef_ListID"
                        If Vendor.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", Vendor.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TermsRef_FullName=@TermsRef_FullName"
                        ' The text is read with the current culture's decimal and group
                        ' separators, so the same string can parse to a different amount, or fail,
                        ' on a machine set to another culture.
                        If Vendor.CreditLimit <> "" Then
                            ' For example, under a culture that uses a period as the decimal
                            ' separator, "1500.00" becomes 1500.00 and is sent as a decimal
                            ' parameter. An empty CreditLimit keeps the stored limit rather than
                            ' clearing it.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(Vendor.CreditLimit))
                            SQLquerySuccess = SQLquerySuccess + ",CreditLimit=@CreditLimit"
                        End If
                        ' VendorTaxIdent is always assigned, so an update with an empty value
                        ' clears the stored identifier.
                        If Vendor.VendorTaxIdent <> "" Then
                            .Parameters.AddWithValue("@VendorTaxIdent", Vendor.VendorTaxIdent)
                        Else
                            .Parameters.AddWithValue("@VendorTaxIdent", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",VendorTaxIdent=@VendorTaxIdent"
                        If Vendor.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(Vendor.IsVendorEligibleFor1099))
                            SQLquerySuccess = SQLquerySuccess + ",IsVendorEligibleFor1099=@IsVendorEligibleFor1099"
                        End If
                        ' Balance is parsed the same way as CreditLimit. Unparsable text throws
                        ' FormatException before ExecuteNonQuery, so none of the fields already
                        ' added to this command reach the database.
                        If Vendor.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(Vendor.Balance))
                            SQLquerySuccess = SQLquerySuccess + ",Balance=@Balance"
                        End If
                        ' The BillingRateRef pair is cleared to NULL when empty, like the other
                        ' always-assigned Ref pairs.
                        If Vendor.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", Vendor.BillingRateRef_ListID)
                        Else
                            .Parameters.AddWithValue("@BillingRateRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        If Vendor.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", Vendor.BillingRateRef_FullName)
                        Else
                            .Parameters.AddWithValue("@BillingRateRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        ' ExternalGUID is not parsed into a Guid here, so any non-empty string is
                        ' sent unchanged.
                        If Vendor.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Vendor.ExternalGUID)
                            SQLquerySuccess = SQLquerySuccess + ",ExternalGUID=@ExternalGUID"
                        End If
                        ' Unlike the other Ref pairs, the SalesTaxCodeRef pair is not cleared when
                        ' empty, so a stored value survives an empty source.
                        If Vendor.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Vendor.SalesTaxCodeRef_ListID)
                            SQLquerySuccess = SQLquerySuccess + ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        ' Because each half is tested on its own, an update that carries only
                        ' SalesTaxCodeRef_FullName changes the name and leaves the stored
                        ' SalesTaxCodeRef_ListID as it was.
                        If Vendor.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Vendor.SalesTaxCodeRef_FullName)
                            SQLquerySuccess = SQLquerySuccess + ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' OpenBalanceDate is parsed like TimeCreated. An empty value keeps the
                        ' stored date.
                        If Vendor.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(Vendor.OpenBalanceDate))
                            SQLquerySuccess = SQLquerySuccess + ",OpenBalanceDate=@OpenBalanceDate"
                        End If
                        ' The CurrencyRef pair is always assigned, so an update without a currency
                        ' clears both stored values.
                        If Vendor.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Vendor.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If Vendor.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Vendor.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        If Vendor.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", Vendor.SalesTaxCountry)
                        Else
                            .Parameters.AddWithValue("@SalesTaxCountry", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",SalesTaxCountry=@SalesTaxCountry"
                        ' IsSalesTaxAgency is assigned only when non-empty, while SalesTaxCountry
                        ' before it and the SalesTaxReturnRef pair after it are cleared when
                        ' empty.
                        If Vendor.IsSalesTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(Vendor.IsSalesTaxAgency))
                            SQLquerySuccess = SQLquerySuccess + ",IsSalesTaxAgency=@IsSalesTaxAgency"
                        End If
                        If Vendor.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", Vendor.SalesTaxReturnRef_ListID)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",SalesTaxReturnRef_ListID=@SalesTaxReturnRef_ListID"
                        If Vendor.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", Vendor.SalesTaxReturnRef_FullName)
                        Else
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",SalesTaxReturnRef_FullName=@SalesTaxReturnRef_FullName"
                        If Vendor.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", Vendor.TaxRegistrationNumber)
                        Else
                            .Parameters.AddWithValue("@TaxRegistrationNumber", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        ' ReportingPeriod is stored as the text received, with no check against a
                        ' list of values.
                        If Vendor.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", Vendor.ReportingPeriod)
                        Else
                            .Parameters.AddWithValue("@ReportingPeriod", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",ReportingPeriod=@ReportingPeriod"
                        ' Each flag keeps its stored value when empty, while the account pair
                        ' after it is cleared. For example, a vendor sent with an empty
                        ' IsTaxTrackedOnPurchases and no purchases account keeps the flag but
                        ' loses the account.
                        If Vendor.IsTaxTrackedOnPurchases <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(Vendor.IsTaxTrackedOnPurchases))
                            SQLquerySuccess = SQLquerySuccess + ",IsTaxTrackedOnPurchases=@IsTaxTrackedOnPurchases"
                        End If
                        If Vendor.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", Vendor.TaxOnPurchasesAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TaxOnPurchasesAccountRef_ListID=@TaxOnPurchasesAccountRef_ListID"
                        If Vendor.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", Vendor.TaxOnPurchasesAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TaxOnPurchasesAccountRef_FullName=@TaxOnPurchasesAccountRef_FullName"
                        If Vendor.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(Vendor.IsTaxTrackedOnSales))
                            SQLquerySuccess = SQLquerySuccess + ",IsTaxTrackedOnSales=@IsTaxTrackedOnSales"
                        End If
                        If Vendor.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", Vendor.TaxOnSalesAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TaxOnSalesAccountRef_ListID=@TaxOnSalesAccountRef_ListID"
                        If Vendor.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", Vendor.TaxOnSalesAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",TaxOnSalesAccountRef_FullName=@TaxOnSalesAccountRef_FullName"
                        If Vendor.IsTaxOnTax <> "" Then
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(Vendor.IsTaxOnTax))
                            SQLquerySuccess = SQLquerySuccess + ",IsTaxOnTax=@IsTaxOnTax"
                        End If
                        ' The fifteen custom fields are always assigned, so an update rewrites all
                        ' of them. For example, a vendor that carries only CustomField1 clears
                        ' CustomField2 through CustomField15.
                        If Vendor.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", Vendor.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField1=@CustomField1"
                        If Vendor.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", Vendor.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField2=@CustomField2"
                        If Vendor.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", Vendor.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField3=@CustomField3"
                        If Vendor.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", Vendor.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField4=@CustomField4"
                        If Vendor.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", Vendor.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField5=@CustomField5"
                        If Vendor.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", Vendor.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField6=@CustomField6"
                        If Vendor.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", Vendor.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField7=@CustomField7"
                        If Vendor.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", Vendor.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField8=@CustomField8"
                        If Vendor.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", Vendor.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField9=@CustomField9"
                        If Vendor.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", Vendor.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField10=@CustomField10"
                        If Vendor.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", Vendor.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField11=@CustomField11"
                        If Vendor.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", Vendor.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField12=@CustomField12"
                        If Vendor.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", Vendor.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField13=@CustomField13"
                        If Vendor.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", Vendor.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField14=@CustomField14"
                        If Vendor.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", Vendor.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        SQLquerySuccess = SQLquerySuccess + ",CustomField15=@CustomField15"
                        ' UserData is assigned only when non-empty, so an empty source value never
                        ' clears what is stored. This field is the reason gSupportUserDataField
                        ' forces the existence check above.
                        If Vendor.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vendor.UserData)
                            SQLquerySuccess = SQLquerySuccess + ",UserData=@UserData"
                        End If
                        ' The Replace matches only when the text begins "UPDATE vendor Set ,",
                        ' which happens exactly when TimeCreated was empty. For example, "UPDATE
                        ' vendor Set ,TimeModified=@TimeModified,..." becomes "UPDATE vendor Set
                        ' TimeModified=@TimeModified,...".
                        SQLquerySuccess = SQLquerySuccess.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")
                        ' The WHERE clause must be the last thing appended to the statement. Any
                        ' clause added after it would follow the WHERE and break the SQL. Because
                        ' the WHERE matches on ListID alone, every row that carries this ListID is
                        ' rewritten.
                        If Vendor.ListID <> "" Then
                            ' @ListID is added after all SET parameters. SqlClient matches
                            ' parameters by name, not by position, so this order does not affect
                            ' which value goes where.
                            .Parameters.AddWithValue("@ListID", Vendor.ListID)
                            SQLquerySuccess = SQLquerySuccess + " WHERE ListID=@ListID"
                        End If

                        ' The command is created without a connection, so the connection, type and
                        ' text must all be set before ExecuteNonQuery. Otherwise it throws.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' CommandText receives the finished string. Strings are immutable, so
                        ' later assignments to SQLquerySuccess for the next vendor do not change
                        ' this command's text.
                        .CommandText = SQLquerySuccess
                    End With
                    ' The affected-row count is not read. A vendor whose row disappeared after the
                    ' lookup still counts as updated.
                    commandSQL.ExecuteNonQuery()
                    ' Dispose is reached only after ExecuteNonQuery returns without an exception.
                    commandSQL.Dispose()
                    ' This counter rises only after the statement succeeds. A vendor that fails is
                    ' not counted.
                    gRowsUpdated = gRowsUpdated + 1
                Else 'INSERT INTO
                    ' Both lists are cleared for each vendor. Otherwise the previous vendor's
                    ' columns would be prefixed to this statement.
                    sqlColumns = ""
                    sqlValues = ""
                    ' Only non-empty fields are named in the INSERT. An omitted column gets
                    ' whatever the table supplies for a missing value, which is its default or
                    ' NULL.
                    SQLquerySuccess = "INSERT INTO vendor ( "
                    ' A new command again, so the INSERT carries only the parameters added in this
                    ' block.
                    commandSQL = New SqlClient.SqlCommand 'build new sql command
                    With commandSQL
                        .Parameters.Clear()
                        ' ListID is the only INSERT entry written without a leading comma, and
                        ' every later column and value adds its own. It must stay first in both
                        ' lists, in step, for the text to begin without a stray comma.
                        If Vendor.ListID <> "" Then
                            ' When ListID is present, the columns start "ListID" and the
                            ' placeholders start "@ListID", which keeps the nth column paired with
                            ' the nth value from the first entry on.
                            .Parameters.AddWithValue("@ListID", Vendor.ListID)
                            sqlColumns = sqlColumns & "ListID"
                            sqlValues = sqlValues & "@ListID"
                        End If
                        If Vendor.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are parsed as in the UPDATE branch, so
                            ' the same text succeeds or fails the same way whichever branch the
                            ' vendor takes.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Vendor.TimeCreated))
                            sqlColumns = sqlColumns & ",TimeCreated"
                            sqlValues = sqlValues & ",@TimeCreated"
                        End If
                        If Vendor.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Vendor.TimeModified))
                            sqlColumns = sqlColumns & ",TimeModified"
                            sqlValues = sqlValues & ",@TimeModified"
                        End If
                        If Vendor.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Vendor.EditSequence)
                            sqlColumns = sqlColumns & ",EditSequence"
                            sqlValues = sqlValues & ",@EditSequence"
                        End If
                        If Vendor.Name <> "" Then
                            .Parameters.AddWithValue("@Name", Vendor.Name)
                            sqlColumns = sqlColumns & ",Name"
                            sqlValues = sqlValues & ",@Name"
                        End If
                        ' Boolean fields are named only when present, so the INSERT never sends
                        ' NULL for a flag. An empty flag is simply absent from the statement.
                        If Vendor.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(Vendor.IsActive))
                            sqlColumns = sqlColumns & ",IsActive"
                            sqlValues = sqlValues & ",@IsActive"
                        End If
                        ' In the INSERT, an empty Ref field is simply omitted. In the UPDATE, the
                        ' same field is written as NULL.
                        If Vendor.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", Vendor.ClassRef_ListID)
                            sqlColumns = sqlColumns & ",ClassRef_ListID"
                            sqlValues = sqlValues & ",@ClassRef_ListID"
                        End If
                        If Vendor.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", Vendor.ClassRef_FullName)
                            sqlColumns = sqlColumns & ",ClassRef_FullName"
                            sqlValues = sqlValues & ",@ClassRef_FullName"
                        End If
                        If Vendor.IsTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(Vendor.IsTaxAgency))
                            sqlColumns = sqlColumns & ",IsTaxAgency"
                            sqlValues = sqlValues & ",@IsTaxAgency"
                        End If
                        If Vendor.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", Vendor.CompanyName)
                            sqlColumns = sqlColumns & ",CompanyName"
                            sqlValues = sqlValues & ",@CompanyName"
                        End If
                        If Vendor.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", Vendor.Salutation)
                            sqlColumns = sqlColumns & ",Salutation"
                            sqlValues = sqlValues & ",@Salutation"
                        End If
                        If Vendor.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", Vendor.FirstName)
                            sqlColumns = sqlColumns & ",FirstName"
                            sqlValues = sqlValues & ",@FirstName"
                        End If
                        If Vendor.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", Vendor.MiddleName)
                            sqlColumns = sqlColumns & ",MiddleName"
                            sqlValues = sqlValues & ",@MiddleName"
                        End If
                        If Vendor.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", Vendor.LastName)
                            sqlColumns = sqlColumns & ",LastName"
                            sqlValues = sqlValues & ",@LastName"
                        End If
                        If Vendor.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", Vendor.JobTitle)
                            sqlColumns = sqlColumns & ",JobTitle"
                            sqlValues = sqlValues & ",@JobTitle"
                        End If
                        ' Address lines are inserted one column each. For example, a vendor with
                        ' only Addr1 and City names just VendorAddress_Addr1 and
                        ' VendorAddress_City.
                        If Vendor.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Vendor.VendorAddress_Addr1)
                            sqlColumns = sqlColumns & ",VendorAddress_Addr1"
                            sqlValues = sqlValues & ",@VendorAddress_Addr1"
                        End If
                        If Vendor.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Vendor.VendorAddress_Addr2)
                            sqlColumns = sqlColumns & ",VendorAddress_Addr2"
                            sqlValues = sqlValues & ",@VendorAddress_Addr2"
                        End If
                        If Vendor.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Vendor.VendorAddress_Addr3)
                            sqlColumns = sqlColumns & ",VendorAddress_Addr3"
                            sqlValues = sqlValues & ",@VendorAddress_Addr3"
                        End If
                        ' This branch tests Addr4 with <>, while the UPDATE branch uses >. Both
                        ' treat Nothing and empty alike, so the two branches agree on which
                        ' addresses are present.
                        If Vendor.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Vendor.VendorAddress_Addr4)
                            sqlColumns = sqlColumns & ",VendorAddress_Addr4"
                            sqlValues = sqlValues & ",@VendorAddress_Addr4"
                        End If
                        If Vendor.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Vendor.VendorAddress_Addr5)
                            sqlColumns = sqlColumns & ",VendorAddress_Addr5"
                            sqlValues = sqlValues & ",@VendorAddress_Addr5"
                        End If
                        If Vendor.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", Vendor.VendorAddress_City)
                            sqlColumns = sqlColumns & ",VendorAddress_City"
                            sqlValues = sqlValues & ",@VendorAddress_City"
                        End If
                        If Vendor.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", Vendor.VendorAddress_State)
                            sqlColumns = sqlColumns & ",VendorAddress_State"
                            sqlValues = sqlValues & ",@VendorAddress_State"
                        End If
                        If Vendor.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Vendor.VendorAddress_PostalCode)
                            sqlColumns = sqlColumns & ",VendorAddress_PostalCode"
                            sqlValues = sqlValues & ",@VendorAddress_PostalCode"
                        End If
                        If Vendor.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", Vendor.VendorAddress_Country)
                            sqlColumns = sqlColumns & ",VendorAddress_Country"
                            sqlValues = sqlValues & ",@VendorAddress_Country"
                        End If
                        If Vendor.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", Vendor.VendorAddress_Note)
                            sqlColumns = sqlColumns & ",VendorAddress_Note"
                            sqlValues = sqlValues & ",@VendorAddress_Note"
                        End If
                        'additional contact list added seperatly
                        If Vendor.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", Vendor.ShipAddress_Addr1)
                            sqlColumns = sqlColumns & ",ShipAddress_Addr1"
                            sqlValues = sqlValues & ",@ShipAddress_Addr1"
                        End If
                        If Vendor.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", Vendor.ShipAddress_Addr2)
                            sqlColumns = sqlColumns & ",ShipAddress_Addr2"
                            sqlValues = sqlValues & ",@ShipAddress_Addr2"
                        End If
                        If Vendor.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", Vendor.ShipAddress_Addr3)
                            sqlColumns = sqlColumns & ",ShipAddress_Addr3"
                            sqlValues = sqlValues & ",@ShipAddress_Addr3"
                        End If
                        If Vendor.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", Vendor.ShipAddress_Addr4)
                            sqlColumns = sqlColumns & ",ShipAddress_Addr4"
                            sqlValues = sqlValues & ",@ShipAddress_Addr4"
                        End If
                        If Vendor.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", Vendor.ShipAddress_Addr5)
                            sqlColumns = sqlColumns & ",ShipAddress_Addr5"
                            sqlValues = sqlValues & ",@ShipAddress_Addr5"
                        End If
                        If Vendor.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", Vendor.ShipAddress_City)
                            sqlColumns = sqlColumns & ",ShipAddress_City"
                            sqlValues = sqlValues & ",@ShipAddress_City"
                        End If
                        If Vendor.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", Vendor.ShipAddress_State)
                            sqlColumns = sqlColumns & ",ShipAddress_State"
                            sqlValues = sqlValues & ",@ShipAddress_State"
                        End If
                        If Vendor.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", Vendor.ShipAddress_PostalCode)
                            sqlColumns = sqlColumns & ",ShipAddress_PostalCode"
                            sqlValues = sqlValues & ",@ShipAddress_PostalCode"
                        End If
                        If Vendor.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", Vendor.ShipAddress_Country)
                            sqlColumns = sqlColumns & ",ShipAddress_Country"
                            sqlValues = sqlValues & ",@ShipAddress_Country"
                        End If
                        If Vendor.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", Vendor.ShipAddress_Note)
                            sqlColumns = sqlColumns & ",ShipAddress_Note"
                            sqlValues = sqlValues & ",@ShipAddress_Note"
                        End If
                        ' Phone through Cc are named only when present. In the UPDATE branch the
                        ' same fields are sent as NULL when empty.
                        If Vendor.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", Vendor.Phone)
                            sqlColumns = sqlColumns & ",Phone"
                            sqlValues = sqlValues & ",@Phone"
                        End If
                        If Vendor.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", Vendor.Mobile)
                            sqlColumns = sqlColumns & ",Mobile"
                            sqlValues = sqlValues & ",@Mobile"
                        End If
                        If Vendor.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", Vendor.Pager)
                            sqlColumns = sqlColumns & ",Pager"
                            sqlValues = sqlValues & ",@Pager"
                        End If
                        If Vendor.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", Vendor.AltPhone)
                            sqlColumns = sqlColumns & ",AltPhone"
                            sqlValues = sqlValues & ",@AltPhone"
                        End If
                        If Vendor.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", Vendor.Fax)
                            sqlColumns = sqlColumns & ",Fax"
                            sqlValues = sqlValues & ",@Fax"
                        End If
                        If Vendor.Email <> "" Then
                            .Parameters.AddWithValue("@Email", Vendor.Email)
                            sqlColumns = sqlColumns & ",Email"
                            sqlValues = sqlValues & ",@Email"
                        End If
                        If Vendor.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", Vendor.Cc)
                            sqlColumns = sqlColumns & ",Cc"
                            sqlValues = sqlValues & ",@Cc"
                        End If
                        If Vendor.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", Vendor.Contact)
                            sqlColumns = sqlColumns & ",Contact"
                            sqlValues = sqlValues & ",@Contact"
                        End If
                        If Vendor.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", Vendor.AltContact)
                            sqlColumns = sqlColumns & ",AltContact"
                            sqlValues = sqlValues & ",@AltContact"
                        End If
                        If Vendor.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", Vendor.NameOnCheck)
                            sqlColumns = sqlColumns & ",NameOnCheck"
                            sqlValues = sqlValues & ",@NameOnCheck"
                        End If
                        If Vendor.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", Vendor.AccountNumber)
                            sqlColumns = sqlColumns & ",AccountNumber"
                            sqlValues = sqlValues & ",@AccountNumber"
                        End If
                        ' This Notes column is the vendor's own text. The entries of
                        ' AdditionalNotesRetList are written to additionalnotesret in the notes
                        ' pass.
                        If Vendor.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", Vendor.Notes)
                            sqlColumns = sqlColumns & ",Notes"
                            sqlValues = sqlValues & ",@Notes"
                        End If
                        ' A Ref pair may be half present. With only VendorTypeRef_FullName set,
                        ' the INSERT names that one column and omits VendorTypeRef_ListID.
                        If Vendor.VendorTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", Vendor.VendorTypeRef_ListID)
                            sqlColumns = sqlColumns & ",VendorTypeRef_ListID"
                            sqlValues = sqlValues & ",@VendorTypeRef_ListID"
                        End If
                        If Vendor.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", Vendor.VendorTypeRef_FullName)
                            sqlColumns = sqlColumns & ",VendorTypeRef_FullName"
                            sqlValues = sqlValues & ",@VendorTypeRef_FullName"
                        End If
                        If Vendor.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", Vendor.TermsRef_ListID)
                            sqlColumns = sqlColumns & ",TermsRef_ListID"
                            sqlValues = sqlValues & ",@TermsRef_ListID"
                        End If
                        If Vendor.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", Vendor.TermsRef_FullName)
                            sqlColumns = sqlColumns & ",TermsRef_FullName"
                            sqlValues = sqlValues & ",@TermsRef_FullName"
                        End If
                        ' CreditLimit is parsed under the current culture, as in the UPDATE
                        ' branch.
                        If Vendor.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(Vendor.CreditLimit))
                            sqlColumns = sqlColumns & ",CreditLimit"
                            sqlValues = sqlValues & ",@CreditLimit"
                        End If
                        If Vendor.VendorTaxIdent <> "" Then
                            .Parameters.AddWithValue("@VendorTaxIdent", Vendor.VendorTaxIdent)
                            sqlColumns = sqlColumns & ",VendorTaxIdent"
                            sqlValues = sqlValues & ",@VendorTaxIdent"
                        End If
                        If Vendor.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(Vendor.IsVendorEligibleFor1099))
                            sqlColumns = sqlColumns & ",IsVendorEligibleFor1099"
                            sqlValues = sqlValues & ",@IsVendorEligibleFor1099"
                        End If
                        ' Each decimal parse happens before ExecuteNonQuery. A parse failure
                        ' therefore means no INSERT is sent for this vendor, and gRowsAdded stays
                        ' unchanged.
                        If Vendor.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(Vendor.Balance))
                            sqlColumns = sqlColumns & ",Balance"
                            sqlValues = sqlValues & ",@Balance"
                        End If
                        If Vendor.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", Vendor.BillingRateRef_ListID)
                            sqlColumns = sqlColumns & ",BillingRateRef_ListID"
                            sqlValues = sqlValues & ",@BillingRateRef_ListID"
                        End If
                        If Vendor.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", Vendor.BillingRateRef_FullName)
                            sqlColumns = sqlColumns & ",BillingRateRef_FullName"
                            sqlValues = sqlValues & ",@BillingRateRef_FullName"
                        End If
                        If Vendor.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Vendor.ExternalGUID)
                            sqlColumns = sqlColumns & ",ExternalGUID"
                            sqlValues = sqlValues & ",@ExternalGUID"
                        End If
                        ' Unlike the UPDATE, the INSERT treats SalesTaxCodeRef like every other
                        ' Ref pair: present values are named and empty ones are omitted.
                        If Vendor.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Vendor.SalesTaxCodeRef_ListID)
                            sqlColumns = sqlColumns & ",SalesTaxCodeRef_ListID"
                            sqlValues = sqlValues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If Vendor.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Vendor.SalesTaxCodeRef_FullName)
                            sqlColumns = sqlColumns & ",SalesTaxCodeRef_FullName"
                            sqlValues = sqlValues & ",@SalesTaxCodeRef_FullName"
                        End If
                        ' OpenBalanceDate is parsed under the current culture, so an unparsable
                        ' date makes the catch skip the vendor.
                        If Vendor.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(Vendor.OpenBalanceDate))
                            sqlColumns = sqlColumns & ",OpenBalanceDate"
                            sqlValues = sqlValues & ",@OpenBalanceDate"
                        End If
                        If Vendor.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Vendor.CurrencyRef_ListID)
                            sqlColumns = sqlColumns & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",@CurrencyRef_ListID"
                        End If
                        If Vendor.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Vendor.CurrencyRef_FullName)
                            sqlColumns = sqlColumns & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",@CurrencyRef_FullName"
                        End If
                        If Vendor.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", Vendor.SalesTaxCountry)
                            sqlColumns = sqlColumns & ",SalesTaxCountry"
                            sqlValues = sqlValues & ",@SalesTaxCountry"
                        End If
                        If Vendor.IsSalesTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(Vendor.IsSalesTaxAgency))
                            sqlColumns = sqlColumns & ",IsSalesTaxAgency"
                            sqlValues = sqlValues & ",@IsSalesTaxAgency"
                        End If
                        If Vendor.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", Vendor.SalesTaxReturnRef_ListID)
                            sqlColumns = sqlColumns & ",SalesTaxReturnRef_ListID"
                            sqlValues = sqlValues & ",@SalesTaxReturnRef_ListID"
                        End If
                        If Vendor.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", Vendor.SalesTaxReturnRef_FullName)
                            sqlColumns = sqlColumns & ",SalesTaxReturnRef_FullName"
                            sqlValues = sqlValues & ",@SalesTaxReturnRef_FullName"
                        End If
                        If Vendor.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", Vendor.TaxRegistrationNumber)
                            sqlColumns = sqlColumns & ",TaxRegistrationNumber"
                            sqlValues = sqlValues & ",@TaxRegistrationNumber"
                        End If
                        If Vendor.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", Vendor.ReportingPeriod)
                            sqlColumns = sqlColumns & ",ReportingPeriod"
                            sqlValues = sqlValues & ",@ReportingPeriod"
                        End If
                        ' The purchase and sales tax flags are named only when present,
                        ' independently of the account pairs that follow them.
                        If Vendor.IsTaxTrackedOnPurchases <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(Vendor.IsTaxTrackedOnPurchases))
                            sqlColumns = sqlColumns & ",IsTaxTrackedOnPurchases"
                            sqlValues = sqlValues & ",@IsTaxTrackedOnPurchases"
                        End If
                        If Vendor.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", Vendor.TaxOnPurchasesAccountRef_ListID)
                            sqlColumns = sqlColumns & ",TaxOnPurchasesAccountRef_ListID"
                            sqlValues = sqlValues & ",@TaxOnPurchasesAccountRef_ListID"
                        End If
                        If Vendor.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", Vendor.TaxOnPurchasesAccountRef_FullName)
                            sqlColumns = sqlColumns & ",TaxOnPurchasesAccountRef_FullName"
                            sqlValues = sqlValues & ",@TaxOnPurchasesAccountRef_FullName"
                        End If
                        If Vendor.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(Vendor.IsTaxTrackedOnSales))
                            sqlColumns = sqlColumns & ",IsTaxTrackedOnSales"
                            sqlValues = sqlValues & ",@IsTaxTrackedOnSales"
                        End If
                        If Vendor.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", Vendor.TaxOnSalesAccountRef_ListID)
                            sqlColumns = sqlColumns & ",TaxOnSalesAccountRef_ListID"
                            sqlValues = sqlValues & ",@TaxOnSalesAccountRef_ListID"
                        End If
                        If Vendor.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", Vendor.TaxOnSalesAccountRef_FullName)
                            sqlColumns = sqlColumns & ",TaxOnSalesAccountRef_FullName"
                            sqlValues = sqlValues & ",@TaxOnSalesAccountRef_FullName"
                        End If
                        If Vendor.IsTaxOnTax <> "" Then
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(Vendor.IsTaxOnTax))
                            sqlColumns = sqlColumns & ",IsTaxOnTax"
                            sqlValues = sqlValues & ",@IsTaxOnTax"
                        End If
                        ' Unlike every other INSERT column, the fifteen custom fields are always
                        ' listed, with NULL when empty. This keeps the column list from ever being
                        ' empty.
                        If Vendor.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", Vendor.CustomField1)
                        Else
                            .Parameters.AddWithValue("@CustomField1", Convert.DBNull)
                        End If
                        ' The column and placeholder are appended outside the If, so both branches
                        ' put the field at the same position in the two lists.
                        sqlColumns = sqlColumns & ",CustomField1"
                        sqlValues = sqlValues & ",@CustomField1"
                        If Vendor.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", Vendor.CustomField2)
                        Else
                            .Parameters.AddWithValue("@CustomField2", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField2"
                        sqlValues = sqlValues & ",@CustomField2"
                        If Vendor.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", Vendor.CustomField3)
                        Else
                            .Parameters.AddWithValue("@CustomField3", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField3"
                        sqlValues = sqlValues & ",@CustomField3"
                        If Vendor.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", Vendor.CustomField4)
                        Else
                            .Parameters.AddWithValue("@CustomField4", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField4"
                        sqlValues = sqlValues & ",@CustomField4"
                        If Vendor.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", Vendor.CustomField5)
                        Else
                            .Parameters.AddWithValue("@CustomField5", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField5"
                        sqlValues = sqlValues & ",@CustomField5"
                        If Vendor.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", Vendor.CustomField6)
                        Else
                            .Parameters.AddWithValue("@CustomField6", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField6"
                        sqlValues = sqlValues & ",@CustomField6"
                        If Vendor.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", Vendor.CustomField7)
                        Else
                            .Parameters.AddWithValue("@CustomField7", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField7"
                        sqlValues = sqlValues & ",@CustomField7"
                        If Vendor.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", Vendor.CustomField8)
                        Else
                            .Parameters.AddWithValue("@CustomField8", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField8"
                        sqlValues = sqlValues & ",@CustomField8"
                        If Vendor.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", Vendor.CustomField9)
                        Else
                            .Parameters.AddWithValue("@CustomField9", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField9"
                        sqlValues = sqlValues & ",@CustomField9"
                        If Vendor.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", Vendor.CustomField10)
                        Else
                            .Parameters.AddWithValue("@CustomField10", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField10"
                        sqlValues = sqlValues & ",@CustomField10"
                        If Vendor.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", Vendor.CustomField11)
                        Else
                            .Parameters.AddWithValue("@CustomField11", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField11"
                        sqlValues = sqlValues & ",@CustomField11"
                        If Vendor.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", Vendor.CustomField12)
                        Else
                            .Parameters.AddWithValue("@CustomField12", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField12"
                        sqlValues = sqlValues & ",@CustomField12"
                        If Vendor.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", Vendor.CustomField13)
                        Else
                            .Parameters.AddWithValue("@CustomField13", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField13"
                        sqlValues = sqlValues & ",@CustomField13"
                        If Vendor.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", Vendor.CustomField14)
                        Else
                            .Parameters.AddWithValue("@CustomField14", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField14"
                        sqlValues = sqlValues & ",@CustomField14"
                        If Vendor.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", Vendor.CustomField15)
                        Else
                            .Parameters.AddWithValue("@CustomField15", Convert.DBNull)
                        End If
                        sqlColumns = sqlColumns & ",CustomField15"
                        sqlValues = sqlValues & ",@CustomField15"
                        ' UserData is listed only when non-empty, which matches how the UPDATE
                        ' treats it.
                        If Vendor.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Vendor.UserData)
                            sqlColumns = sqlColumns & ",UserData"
                            sqlValues = sqlValues & ",@UserData"
                        End If


                        ' Worked example: with ListID, Name and the custom fields present, the
                        ' text becomes "INSERT INTO vendor (
                        ' ListID,Name,CustomField1,...,CustomField15 ) VALUES (
                        ' @ListID,@Name,@CustomField1,...,@CustomField15 )". The two lists must
                        ' name the same fields in the same order.
                        SQLquerySuccess = SQLquerySuccess & sqlColumns & " ) VALUES ( " & sqlValues & " )"

                        ' The connection is attached only now, after the text and parameters are
                        ' complete, as in the UPDATE branch.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' The finished text is the one logged by the catch if ExecuteNonQuery
                        ' fails.
                        .CommandText = SQLquerySuccess
                    End With
                    ' If the insert fails, the catch below runs, gRowsAdded does not rise, and
                    ' this vendor's children are left out of the totals.
                    commandSQL.ExecuteNonQuery()
                    ' Dispose is reached only after the INSERT returns without an exception.
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End If
                ' gRowsAdded and gRowsUpdated are not reset in this method, so the reported figure
                ' also includes rows from earlier calls unless they are reset elsewhere. The child
                ' totals below grow only once this vendor's row has been written. The child passes
                ' still write children for every vendor in the list, including one whose own row
                ' failed, and those children are not in the totals.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                'set the total counts for the subrecords for later

                additionalContactCnt = additionalContactCnt + Vendor.additionalContactList.Count
                ' If AdditionalNotesRetList is Nothing, this line throws after the row has been
                ' written and after additionalContactCnt has grown. The catch then logs it, so the
                ' vendor counts as added or updated while the notes, contacts and prefill totals
                ' leave it out.
                additionalNotesCnt = additionalNotesCnt + Vendor.AdditionalNotesRetList.Count
                ' The contact total is taken here, before the contacts pass, so that pass reports
                ' against a total fixed in advance.
                contactsRetCnt = contactsRetCnt + Vendor.contactsRetList.Count
                ' The prefill total is the last one gathered. An exception on an earlier line of
                ' this group leaves it without this vendor.
                prefillAccountCnt = prefillAccountCnt + Vendor.prefillAccountRetList.Count
            Catch ex As Exception
                ' A failing vendor is logged and reported through NewError, then the loop
                ' continues with the next vendor. Nothing is rolled back.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & Vendor.ListID & ". " & SQLquerySuccess & " " & ex.Message, gMyName, False)
                ' NewError receives the table name from TableNameQB and the exception message. The
                ' ListID and the statement text go only to the log line above.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next
        'populate subrecords if set

        '****************************************************************************
        '************ populate sub records
        '****************************************************************************
        If gSupportSubTablesPopulate Then
            'AdditionalContact
            ' AdditionalContactRef() refNumber -> '[ContactName,ContactValue]
            For Each Vendor In _vendorList
                ' A vendor's stored rows in additionalcontactret are deleted and rewritten when
                ' it has at least one additional contact now. For a vendor whose list is empty,
                ' the stored rows are only deleted, in the Else branch below. The same rule
                ' applies to the contacts and notes passes below.
                If Vendor.additionalContactList.Count > 0 Then
                    ' Each vendor's additional contacts get their own Try, so one vendor's failure
                    ' does not stop the pass for the vendors after it.
                    Try
                        ' StatusEvent is raised here and again after the delete, so each vendor
                        ' with additional contacts produces two identical status messages.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' This check is reached only for vendors that have rows of this kind. A
                        ' cancel here leaves the remaining vendors, and any later child pass,
                        ' unwritten.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The delete must run before the inserts. Otherwise re-sending a vendor
                        ' would add a second copy of every child row. The delete is keyed on
                        ' Vendor.ListID, while each inserted row takes its parent key from its own
                        ' PARENT_IDKEY. Both must name the same vendor for the rows to be replaced
                        ' rather than added to.
                        DeleteChildRecordFromDB("additionalcontactret", Vendor.ListID) 'remove any child recotds matching
                        ' ChildTableEvent names the table being filled, and it is raised again
                        ' with an empty string after the vendor's last row. When an insert fails,
                        ' the catch is entered first and that closing call is skipped.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' The per-vendor row number used for the progress report.
                        Dim childRowCnt As Long = 0
                        ' One INSERT statement is sent per item, in list order.
                        For Each additionalContactRef In Vendor.additionalContactList
                            childRowCnt = childRowCnt + 1
                            ' CInt throws OverflowException once either count passes
                            ' 2,147,483,647. childRowCnt starts again from 0 for each vendor,
                            ' while the second figure is the total gathered in the first loop.
                            RaiseEvent ChildRecordEvent(CInt(childRowCnt), CInt(additionalContactCnt))
                            ' Both lists are cleared per item, not per vendor, so each INSERT
                            ' names only the fields of this one entry.
                            sqlColumns = ""
                            sqlValues = ""
                            SQLquerySuccess = "INSERT INTO additionalcontactret ( "
                            commandSQL = New SqlClient.SqlCommand 'build new sql command
                            With commandSQL
                                .Parameters.Clear()
                                ' ContactName opens the column list without a comma. Every later
                                ' column adds its own, so ContactName has to stay first.
                                If additionalContactRef.ContactName <> "" Then
                                    .Parameters.AddWithValue("@ContactName", additionalContactRef.ContactName)
                                    sqlColumns = sqlColumns & "ContactName"
                                    sqlValues = sqlValues & "@ContactName"
                                End If
                                If additionalContactRef.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", additionalContactRef.ContactValue)
                                    sqlColumns = sqlColumns & ",ContactValue"
                                    sqlValues = sqlValues & ",@ContactValue"
                                End If
                                If additionalContactRef.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", additionalContactRef.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out. Otherwise the value goes as its string form, for
                                ' example 3 becomes "3", and SQL Server converts it to the
                                ' column's type on insert.
                                If additionalContactRef.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", additionalContactRef.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If
                                ' For an entry with all four fields, the text becomes "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @ContactName,@ContactValue,@PARENT_IDKEY,@SeqNum )".
                                SQLquerySuccess = SQLquerySuccess & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLquerySuccess
                            End With
                            ' A failure here ends this vendor's pass at the catch below. The
                            ' delete and the rows inserted before the failure remain, and the rest
                            ' of this vendor's list is not written.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' The closing event is reached only when every item of this vendor was
                        ' inserted.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The catch covers the delete and every insert for this vendor, so a
                        ' failure in the delete also skips all of this vendor's inserts.
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & Vendor.ListID & ". " & SQLquerySuccess & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                Else
                    ' This delete sits outside any Try. An exception from it is not caught here
                    ' and ends the whole method, leaving later vendors and passes unwritten.
                    DeleteChildRecordFromDB("additionalcontactret", Vendor.ListID)
                End If
            Next 'Vendor
            'contactsRetList
            ' ContactsRet() refNumber -> '[refNumber]
            For Each Vendor In _vendorList
                ' The contacts pass follows the same rule as the first pass: vendors that have
                ' contacts now are deleted and rewritten, the others only deleted.
                If Vendor.contactsRetList.Count > 0 Then
                    Try
                        ' As in the first pass, the status is raised before the cancel check and
                        ' again after the delete.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The delete is keyed on the vendor's ListID. Each contact's own
                        ' additional contacts are handled per contact further down.
                        DeleteChildRecordFromDB("contactsret", Vendor.ListID) 'remove any child recotds matching
                        ' ChildTableEvent reports contactsret even though the nested additional
                        ' contacts below go to another table in the same iteration.
                        RaiseEvent ChildTableEvent("ContactsRet")
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        Dim childRowCnt As Long = 0
                        ' Each contact produces one contactsret row followed by its own additional
                        ' contacts, so the statements alternate between the two tables: contact 1,
                        ' its additional contacts, contact 2, and so on.
                        For Each contactsRet In Vendor.contactsRetList
                            childRowCnt = childRowCnt + 1
                            ' The progress figure counts contacts only. The nested additional
                            ' contact inserts in the same iteration do not advance it.
                            RaiseEvent ChildRecordEvent(CInt(childRowCnt), CInt(contactsRetCnt))
                            sqlColumns = ""
                            sqlValues = ""
                            SQLquerySuccess = "INSERT INTO contactsret ( "
                            commandSQL = New SqlClient.SqlCommand 'build new sql command
                            With commandSQL
                                .Parameters.Clear()
                                ' listID and ListID name the same member, because VB identifiers
                                ' ignore letter case. This is the contact's own ListID, and it
                                ' must stay first in the column list.
                                If contactsRet.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", contactsRet.ListID)
                                    sqlColumns = sqlColumns & "ListID"
                                    sqlValues = sqlValues & "@ListID"
                                End If
                                ' Contact timestamps are parsed with Convert.ToDateTime, so an
                                ' unparsable value throws before this contact's INSERT is sent.
                                ' The contacts already written for this vendor stay.
                                If contactsRet.TimeCreated <> "" Then
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(contactsRet.TimeCreated))
                                    sqlColumns = sqlColumns & ",TimeCreated"
                                    sqlValues = sqlValues & ",@TimeCreated"
                                End If
                                If contactsRet.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(contactsRet.TimeModified))
                                    sqlColumns = sqlColumns & ",TimeModified"
                                    sqlValues = sqlValues & ",@TimeModified"
                                End If
                                If contactsRet.EditSequence <> "" Then
                                    .Parameters.AddWithValue("@EditSequence", contactsRet.EditSequence)
                                    sqlColumns = sqlColumns & ",EditSequence"
                                    sqlValues = sqlValues & ",@EditSequence"
                                End If
                                If contactsRet.Contact <> "" Then
                                    .Parameters.AddWithValue("@Contact", contactsRet.Contact)
                                    sqlColumns = sqlColumns & ",Contact"
                                    sqlValues = sqlValues & ",@Contact"
                                End If
                                If contactsRet.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", contactsRet.Salutation)
                                    sqlColumns = sqlColumns & ",Salutation"
                                    sqlValues = sqlValues & ",@Salutation"
                                End If
                                If contactsRet.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", contactsRet.FirstName)
                                    sqlColumns = sqlColumns & ",FirstName"
                                    sqlValues = sqlValues & ",@FirstName"
                                End If
                                If contactsRet.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", contactsRet.MiddleName)
                                    sqlColumns = sqlColumns & ",MiddleName"
                                    sqlValues = sqlValues & ",@MiddleName"
                                End If
                                If contactsRet.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", contactsRet.LastName)
                                    sqlColumns = sqlColumns & ",LastName"
                                    sqlValues = sqlValues & ",@LastName"
                                End If
                                If contactsRet.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", contactsRet.JobTitle)
                                    sqlColumns = sqlColumns & ",JobTitle"
                                    sqlValues = sqlValues & ",@JobTitle"
                                End If
                                ' PARENT_IDKEY is what ties this contact to its vendor. The delete
                                ' above matches on that vendor's ListID.
                                If contactsRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", contactsRet.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                If contactsRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", contactsRet.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If

                                ' For example, a contact with ListID, FirstName and PARENT_IDKEY
                                ' gives "INSERT INTO contactsret ( ListID,FirstName,PARENT_IDKEY )
                                ' VALUES ( @ListID,@FirstName,@PARENT_IDKEY )".
                                SQLquerySuccess = SQLquerySuccess & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLquerySuccess
                            End With
                            ' The contact row is inserted before its additional contacts are
                            ' handled, so a failure in the nested loop leaves this contact's row
                            ' in place.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                            'AdditionalContact
                            ' AdditionalContactRef() refNumber -> '[ContactName,ContactValue]
                            DeleteChildRecordFromDB("additionalcontactret", contactsRet.ListID) 'remove any child recotds matching
                            ' These rows go into the same additionalcontactret table as the
                            ' vendor-level ones in the first pass, told apart only by their parent
                            ' key. Unlike that pass, the delete above is called for every contact,
                            ' even one whose additionalContactList is empty. These nested rows are
                            ' not counted in any ChildRecordEvent.
                            For Each additionalContactRef In contactsRet.additionalContactList
                                ' Cleared per nested item, so one entry's columns never leak into
                                ' the next entry's statement.
                                sqlColumns = ""
                                sqlValues = ""
                                SQLquerySuccess = "INSERT INTO additionalcontactret ( "
                                commandSQL = New SqlClient.SqlCommand 'build new sql command
                                With commandSQL
                                    .Parameters.Clear()
                                    If additionalContactRef.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", additionalContactRef.ContactName)
                                        sqlColumns = sqlColumns & "ContactName"
                                        sqlValues = sqlValues & "@ContactName"
                                    End If
                                    If additionalContactRef.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", additionalContactRef.ContactValue)
                                        sqlColumns = sqlColumns & ",ContactValue"
                                        sqlValues = sqlValues & ",@ContactValue"
                                    End If
                                    ' PARENT_IDKEY comes from the nested item. The delete just
                                    ' above is keyed on the contact's ListID, so both must name
                                    ' the same contact for rows to be replaced.
                                    If additionalContactRef.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", additionalContactRef.PARENT_IDKEY)
                                        sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                        sqlValues = sqlValues & ",@PARENT_IDKEY"
                                    End If
                                    If additionalContactRef.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", additionalContactRef.SeqNum.ToString)
                                        sqlColumns = sqlColumns & ",SeqNum"
                                        sqlValues = sqlValues & ",@SeqNum"
                                    End If
                                    ' The statement has the same shape as the vendor-level
                                    ' additional contact INSERT, differing only in the values the
                                    ' parameters carry.
                                    SQLquerySuccess = SQLquerySuccess & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = SQLquerySuccess
                                End With
                                ' A failure in a nested insert also ends the rest of this vendor's
                                ' contacts, because the catch belongs to the vendor-level Try, not
                                ' to the contact.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()
                            Next

                        Next
                        ' As in the first pass, the closing event is skipped when any insert for
                        ' this vendor throws.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' The logged statement may be a contactsret or an additionalcontactret
                        ' INSERT, whichever was built last.
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & Vendor.ListID & ". " & SQLquerySuccess & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                Else
                    ' For a vendor without contacts, only contactsret is passed to
                    ' DeleteChildRecordFromDB here. No delete is made for the additionalcontactret
                    ' rows keyed on its former contacts' ListIDs.
                    DeleteChildRecordFromDB("contactsret", Vendor.ListID)
                End If
            Next 'Vendor
            'AdditionalNotesRet
            ' AdditionalNotesRet() refNumber -> '[RefNumber,Date,[Note] ]
            For Each Vendor In _vendorList
                ' The notes pass follows the same rule as the first pass: vendors that have notes
                ' now are deleted and rewritten, the others only deleted.
                If Vendor.AdditionalNotesRetList.Count > 0 Then
                    ' Each vendor's notes run inside their own Try, so one vendor's bad note does
                    ' not stop the pass.
                    Try
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The delete precedes the inserts inside the same Try, so if the delete
                        ' fails, none of this vendor's notes are written.
                        DeleteChildRecordFromDB("additionalnotesret", Vendor.ListID) 'remove any child recotds matching
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        Dim childRowCnt As Long = 0
                        For Each AdditionalNotesRet In Vendor.AdditionalNotesRetList
                            childRowCnt = childRowCnt + 1
                            ' For example, vendors with 2 and 3 notes report 1 of 5 and 2 of 5,
                            ' then 1 of 5, 2 of 5 and 3 of 5.
                            RaiseEvent ChildRecordEvent(CInt(childRowCnt), CInt(additionalNotesCnt))
                            ' Both lists are reset for each note, so each INSERT names only that
                            ' note's fields.
                            sqlColumns = ""
                            sqlValues = ""
                            SQLquerySuccess = "INSERT INTO additionalnotesret ( "
                            commandSQL = New SqlClient.SqlCommand 'build new sql command
                            With commandSQL
                                .Parameters.Clear()
                                ' NoteID is parsed with Integer.Parse under the current culture.
                                ' For example, "12" gives 12. Text such as "12.5" throws
                                ' FormatException, and anything above 2,147,483,647 throws
                                ' OverflowException. Either one ends this vendor's notes: rows
                                ' already inserted stay, and the remaining notes are skipped.
                                If AdditionalNotesRet.NoteID <> "" Then
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(AdditionalNotesRet.NoteID))
                                    sqlColumns = sqlColumns & "NoteID"
                                    sqlValues = sqlValues & "@NoteID"
                                End If
                                ' DateNote is read with Convert.ToDateTime under the current
                                ' culture. Unparsable text throws FormatException and ends this
                                ' vendor's notes.
                                If AdditionalNotesRet.DateNote <> "" Then
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(AdditionalNotesRet.DateNote))
                                    sqlColumns = sqlColumns & ",DateNote"
                                    sqlValues = sqlValues & ",@DateNote"
                                End If
                                ' The note text is sent as received, with no trimming.
                                If AdditionalNotesRet.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", AdditionalNotesRet.Notes)
                                    sqlColumns = sqlColumns & ",Notes"
                                    sqlValues = sqlValues & ",@Notes"
                                End If
                                ' PARENT_IDKEY comes from the note itself, while the delete above
                                ' used Vendor.ListID.
                                If AdditionalNotesRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", AdditionalNotesRet.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                If AdditionalNotesRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", AdditionalNotesRet.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If
                                ' For example, a note with all five fields gives "INSERT INTO
                                ' additionalnotesret ( NoteID,DateNote,Notes,PARENT_IDKEY,SeqNum )
                                ' VALUES ( @NoteID,@DateNote,@Notes,@PARENT_IDKEY,@SeqNum )".
                                SQLquerySuccess = SQLquerySuccess & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLquerySuccess
                            End With
                            ' NoteID and DateNote are parsed before this call, so a parse failure
                            ' means this note's INSERT is never sent.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & Vendor.ListID & ". " & SQLquerySuccess & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                Else
                    ' This Else delete, like the others, is outside any Try, so an exception from
                    ' it ends the method.
                    DeleteChildRecordFromDB("additionalnotesret", Vendor.ListID)
                End If
            Next 'Vendor
            'PrefillAccountRef
            ' PrefillAccountRef() refNumber -> '[ListID,FullName]
            For Each Vendor In _vendorList
                ' Only vendors that have prefill accounts now are deleted and rewritten in this
                ' pass.
                If Vendor.prefillAccountRetList.Count > 0 Then
                    ' There is no Else branch in this pass. A vendor whose prefillAccountRetList
                    ' is empty is not passed to DeleteChildRecordFromDB for prefillaccountret,
                    ' unlike in the other three passes.
                    Try
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The delete is keyed on the vendor's ListID and runs before any prefill
                        ' insert for that vendor.
                        DeleteChildRecordFromDB("prefillaccountret", Vendor.ListID) 'remove any child recotds matching
                        RaiseEvent ChildTableEvent("PrefillAccountRef")
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        Dim childRowCnt As Long = 0
                        For Each PrefillAccountRet In Vendor.prefillAccountRetList
                            childRowCnt = childRowCnt + 1
                            ' The total comes from the first loop, so the figure can be smaller
                            ' than the number of rows this pass writes.
                            RaiseEvent ChildRecordEvent(CInt(childRowCnt), CInt(prefillAccountCnt))
                            sqlColumns = ""
                            sqlValues = ""
                            SQLquerySuccess = "INSERT INTO prefillaccountret ( "
                            commandSQL = New SqlClient.SqlCommand 'build new sql command
                            With commandSQL
                                .Parameters.Clear()
                                ' This is the account's ListID, not the vendor's. The vendor link
                                ' travels in PARENT_IDKEY.
                                If PrefillAccountRet.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", PrefillAccountRet.ListID)
                                    sqlColumns = sqlColumns & "ListID"
                                    sqlValues = sqlValues & "@ListID"
                                End If
                                ' The FullName is tested independently of the ListID, so an
                                ' account may be stored with only one of the two.
                                If PrefillAccountRet.FullName <> "" Then
                                    .Parameters.AddWithValue("@FullName", PrefillAccountRet.FullName)
                                    sqlColumns = sqlColumns & ",FullName"
                                    sqlValues = sqlValues & ",@FullName"
                                End If
                                ' PARENT_IDKEY links each prefill row to its vendor, in the same
                                ' way as in the other child tables.
                                If PrefillAccountRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", PrefillAccountRet.PARENT_IDKEY)
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",@PARENT_IDKEY"
                                End If
                                If PrefillAccountRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", PrefillAccountRet.SeqNum.ToString)
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",@SeqNum"
                                End If
                                ' For example, an account with ListID, FullName and PARENT_IDKEY
                                ' gives "INSERT INTO prefillaccountret (
                                ' ListID,FullName,PARENT_IDKEY ) VALUES (
                                ' @ListID,@FullName,@PARENT_IDKEY )".
                                SQLquerySuccess = SQLquerySuccess & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = SQLquerySuccess
                            End With
                            ' Each account is its own statement, so the accounts inserted before a
                            ' failure are not undone.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' Reached only when all of this vendor's prefill accounts were inserted.
                        RaiseEvent ChildTableEvent("")
                    Catch ex As Exception
                        ' A failure affects only this vendor's prefill rows. Rows already inserted
                        ' for it stay, and the loop moves on to the next vendor.
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & Vendor.ListID & ". " & SQLquerySuccess & " " & ex.Message, gMyName, False)
                        ' As in the other passes, NewError gets only the message, while the ListID
                        ' and statement go to the log line.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                End If
            Next 'Vendor
        End If
    End Sub
#End Region
#End Region
#End Region
End Class
