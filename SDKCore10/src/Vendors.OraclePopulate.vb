Imports EDI.Constant

Partial Public Class Vendors

#Region "Oracle"

    ''' <summary>
    ''' Writes each vendor in the list to the vendor table, updating when its ListID is found and
    ''' inserting otherwise. When gSupportSubTablesPopulate is set, it then replaces the vendor's
    ''' child rows. Each vendor, and each vendor's block in every child pass, runs in its own Try,
    ''' so a failure is logged and the run goes on. The method returns early, with no further
    ''' writes, once gCancel is seen.
    ''' </summary>
    Private Sub OraclePopulate(_vendorList As List(Of Vendor))
        ' sSql holds the text of whichever statement is being built and is shared by the main
        ' vendor loop and all four child passes. Every Catch logs its current content, so the SQL
        ' in an error entry is whatever sSql held at the moment of the failure. That is not always
        ' the statement that failed.
        Dim sSql As String = ""
        ' vSql carries only the existence count query. The count text never goes into sSql, so a
        ' failure in that query logs an empty statement for the vendor rather than the SELECT.
        Dim vSql As String = ""
        ' sqlColumns and sqlValues are used only by the INSERT paths, for the vendor row and for
        ' every child row. Each INSERT clears both before its first append and joins them into
        ' sSql once all of its fields have been tested. Their content between statements has no
        ' meaning.
        Dim sqlColumns As String = ""
        Dim sqlValues As String = ""
        ' cnt is declared once, outside the loop, and is an Object because ExecuteScalar returns
        ' one. When the existence check is skipped for a vendor, the test below sees the count
        ' read for an earlier vendor. If no count has run yet in this call, it sees the initial 0,
        ' which sends the vendor down the INSERT path.
        Dim cnt As Object = 0
        ' additionalContactCount and the three totals below it are filled only in the main loop
        ' and read only in the child passes, where each is passed as the second argument of
        ' ChildRecordEvent. They start at 0 for every call and are not reset between passes. Each
        ' pass therefore reports against totals gathered before any child row was written.
        Dim additionalContactCount As Long = 0
        Dim additionalNotesRetCount As Long = 0
        ' contactsRetCount counts contacts only. The additional contacts nested under each contact
        ' are added to none of the four totals, and their inserts raise no ChildRecordEvent. A
        ' vendor with 2 contacts holding 3 nested rows each adds 2 here and leaves 6 rows
        ' uncounted.
        Dim contactsRetCount As Long = 0
        Dim prefillAccountRetCount As Long = 0

        ' Vendors are processed in list order. Each statement uses a new command on the shared
        ' connection oConnOracle.
        For Each pVendor In _vendorList
            ' Everything done for one vendor, from the cancel check to the child totals, runs
            ' inside this Try. An empty _vendorList skips the body entirely: no status, record or
            ' cancel event is raised, and the child passes then loop over the same empty list. A
            ' list that is Nothing makes the For Each itself throw, outside any Try in this
            ' method.
            Try
                ' Cancel is checked once per vendor, before any work on it. Exit Sub returns at
                ' once, so none of the child-table passes run. Rows already written stay in place.
                If gCancel = True Then
                    ' CancelEvent is raised before returning, and no RecordEvent follows it for
                    ' this vendor. The last RecordEvent that listeners saw is therefore the one
                    ' from the most recent vendor written without error.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' This reset is what keeps the error log limited to the current vendor's
                ' statement.
                sSql = ""
                ' Status is raised once per vendor, before the existence check. It appears even
                ' for a vendor that then fails.
                RaiseEvent StatusEvent("Sending to database: Vendor")
                ' The existence check runs only when gSupportUserDataField is set, gAppendData is
                ' empty, or gTableHasRecords is set. If none of these holds, no query is made for
                ' this vendor and cnt keeps its previous value.
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then
                    ' This method never assigns gSupportUserDataField, gAppendData or
                    ' gTableHasRecords. Unless an event handler changes them, the check runs
                    ' either for every vendor in a call or for none. When it runs for none, cnt
                    ' stays at its initial 0 and every vendor in the list goes to the INSERT path.
                    ' :ListID is the only placeholder, so positional binding cannot mismatch it.
                    vSql = "SELECT COUNT(*) FROM vendor WHERE ListID = :ListID"
                    ' A new command is made for each vendor's count and disposed right after
                    ' ExecuteScalar. If ExecuteScalar throws, that dispose is skipped, but
                    ' commandOracle still refers to the count command, so the Catch disposes it.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(vSql, oConnOracle)
                    ' ListID is passed as an empty string when it is Nothing, so the existence
                    ' check still runs instead of failing while the parameter is built.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(pVendor.ListID, "")))
                    ' ExecuteScalar returns the single COUNT(*) value as an Object. A ListID
                    ' stored once gives 1 and the vendor is updated, and one not yet stored gives
                    ' 0 and the vendor is inserted. Oracle treats an empty string as NULL, and
                    ' "ListID = NULL" matches no row, so a vendor whose ListID is empty or Nothing
                    ' always counts 0 here.
                    cnt = commandOracle.ExecuteScalar
                    ' On the normal path each command is disposed before the next one is created,
                    ' so the method holds at most one live command at a time.
                    commandOracle.Dispose()
                End If
                ' This comparison is late-bound on an Object, which compiles only with Option
                ' Strict Off. COUNT(*) always returns exactly one row, so after the query cnt
                ' holds a number and is never null. Any count above zero takes the UPDATE path,
                ' including a ListID stored more than once, and the UPDATE then changes every
                ' matching row.
                If cnt > 0 Then
                    ' Only fields with a non-empty value are written. An empty field in the source
                    ' leaves the stored column unchanged rather than clearing it. VB's = treats a
                    ' Nothing string as equal to "", so fields that are Nothing are skipped the
                    ' same way. For a vendor with only TimeCreated, Name and ListID set, the
                    ' finished text is "UPDATE vendor Set TimeCreated
                    ' =:TimeCreated,Name=:Name WHERE ListID=:ListID".
                    sSql = "UPDATE vendor Set "
                    ' The UPDATE command starts empty. Parameters are added while each field is
                    ' tested, and the text, command type and connection are set only after the
                    ' last SET clause and the WHERE clause are known.
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    ' Parameters are added in the same order as their placeholders appear in the
                    ' SQL text. OracleCommand binds by position unless BindByName is set to True,
                    ' and it is not set here. If one Add call is moved without its clause, values
                    ' land in the wrong columns. ListID is added last because its placeholder sits
                    ' in the WHERE clause at the end of the statement.
                    With commandOracle
                        .Parameters.Clear()

                        ' In VB, Not binds more loosely than =, so this reads Not (TimeCreated =
                        ' "") and is true for any text of one or more characters. A value made of
                        ' a single space therefore passes the test and reaches Convert.ToDateTime,
                        ' which cannot parse it. The whole vendor then goes to the Catch with
                        ' nothing written.
                        If Not pVendor.TimeCreated = "" Then
                            ' Convert.ToDateTime parses the text using the current culture. Text
                            ' it cannot parse throws a FormatException, which the Catch below
                            ' handles by logging and moving to the next vendor. Nothing is written
                            ' for that vendor because the statement has not run yet.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(pVendor.TimeCreated)))
                            ' This is the only SET clause without a leading comma, and every later
                            ' clause begins with ",". When TimeCreated is empty, the comma of the
                            ' first clause that follows is removed before the WHERE is appended.
                            sSql = sSql & "TimeCreated =:TimeCreated"
                        End If

                        ' TimeModified is parsed the same way. Both timestamps are bound as
                        ' DateTime values, not text, so the column receives what
                        ' Convert.ToDateTime produced rather than the source string.
                        If Not pVendor.TimeModified = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(pVendor.TimeModified)))
                            sSql = sSql & ",TimeModified=:TimeModified"
                        End If

                        ' EditSequence, like every field here except the two timestamps,
                        ' OpenBalanceDate, CreditLimit and Balance, is bound as the raw string.
                        ' ODP.NET infers the parameter type from the .NET value, so these go to
                        ' the database as character data, and any conversion to the column's type
                        ' happens there.
                        If Not pVendor.EditSequence = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", pVendor.EditSequence))
                            sSql = sSql & ",EditSequence=:EditSequence"
                        End If

                        ' Trace with TimeCreated empty and Name as the first non-empty field:
                        ' after this block sSql is "UPDATE vendor Set ,Name=:Name" and the command
                        ' holds one parameter. The leading comma stays until the Replace after the
                        ' last field.
                        If Not pVendor.Name = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", pVendor.Name))
                            sSql = sSql & ",Name=:Name"
                        End If

                        ' IsActive is written as the text the vendor holds, with no conversion to
                        ' a boolean or a number. The same holds for IsTaxAgency,
                        ' IsVendorEligibleFor1099, IsSalesTaxAgency and the other flag fields
                        ' below, so stored values follow the spelling of the source strings
                        ' exactly.
                        If Not pVendor.IsActive = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", pVendor.IsActive))
                            sSql = sSql & ",IsActive=:IsActive"
                        End If

                        ' The ListID and FullName of a reference are tested separately. A vendor
                        ' with ClassRef_FullName set but ClassRef_ListID empty changes only the
                        ' FullName column. The stored ClassRef_ListID stays as it was, even if the
                        ' two columns then name different classes.
                        If Not pVendor.ClassRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", pVendor.ClassRef_ListID))
                            sSql = sSql & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        ' Trace with TimeCreated set and only the class reference besides it: sSql
                        ' reads "UPDATE vendor Set TimeCreated
                        ' =:TimeCreated,ClassRef_ListID=:ClassRef_ListID,ClassRef_FullName=:ClassRef_FullName".
                        ' The parameters are TimeCreated, ClassRef_ListID and ClassRef_FullName,
                        ' in that order.
                        If Not pVendor.ClassRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", pVendor.ClassRef_FullName))
                            sSql = sSql & ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If Not pVendor.IsTaxAgency = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxAgency", pVendor.IsTaxAgency))
                            sSql = sSql & ",IsTaxAgency=:IsTaxAgency"
                        End If

                        ' Positions depend on which fields are filled, not on fixed slots. With
                        ' only Name and CompanyName set, Name is bound first and CompanyName
                        ' second, matching ",Name=:Name,CompanyName=:CompanyName" in the text.
                        ' With Name empty, CompanyName moves to the first position.
                        If Not pVendor.CompanyName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", pVendor.CompanyName))
                            sSql = sSql & ",CompanyName=:CompanyName"
                        End If
                        If Not pVendor.Salutation = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", pVendor.Salutation))
                            sSql = sSql & ",Salutation=:Salutation"
                        End If

                        ' FirstName, MiddleName and LastName are separate columns, and no full
                        ' name is built from them here. An empty MiddleName drops only its own
                        ' clause, so its neighbors are still written and the stored middle name
                        ' stays.
                        If Not pVendor.FirstName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", pVendor.FirstName))
                            sSql = sSql & ",FirstName=:FirstName"
                        End If
                        If Not pVendor.MiddleName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", pVendor.MiddleName))
                            sSql = sSql & ",MiddleName=:MiddleName"
                        End If

                        If Not pVendor.LastName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", pVendor.LastName))
                            sSql = sSql & ",LastName=:LastName"
                        End If

                        If Not pVendor.JobTitle = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("JobTitle", pVendor.JobTitle))
                            sSql = sSql & ",JobTitle=:JobTitle"
                        End If

                        ' The vendor address spans ten columns: five lines, then city, state,
                        ' postal code, country and note, each tested on its own. Clearing one line
                        ' in the source does not clear its column, so a stored Addr3 can remain
                        ' beside a changed Addr1 and Addr2.
                        If Not pVendor.VendorAddress_Addr1 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr1", pVendor.VendorAddress_Addr1))
                            sSql = sSql & ",VendorAddress_Addr1=:VendorAddress_Addr1"
                        End If

                        If Not pVendor.VendorAddress_Addr2 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr2", pVendor.VendorAddress_Addr2))
                            sSql = sSql & ",VendorAddress_Addr2=:VendorAddress_Addr2"
                        End If

                        If Not pVendor.VendorAddress_Addr3 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr3", pVendor.VendorAddress_Addr3))
                            sSql = sSql & ",VendorAddress_Addr3=:VendorAddress_Addr3"
                        End If
                        ' This test is written as > "" where the others use Not = "". For strings
                        ' the two agree: every non-empty string sorts after "", and VB compares
                        ' Nothing as "", so Nothing is skipped here as well.
                        If pVendor.VendorAddress_Addr4 > "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr4", pVendor.VendorAddress_Addr4))
                            sSql = sSql & ",VendorAddress_Addr4=:VendorAddress_Addr4"
                        End If
                        If Not pVendor.VendorAddress_Addr5 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr5", pVendor.VendorAddress_Addr5))
                            sSql = sSql & ",VendorAddress_Addr5=:VendorAddress_Addr5"
                        End If
                        If Not pVendor.VendorAddress_City = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_City", pVendor.VendorAddress_City))
                            sSql = sSql & ",VendorAddress_City=:VendorAddress_City"
                        End If
                        If Not pVendor.VendorAddress_State = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_State", pVendor.VendorAddress_State))
                            sSql = sSql & ",VendorAddress_State=:VendorAddress_State"
                        End If
                        If Not pVendor.VendorAddress_PostalCode = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_PostalCode", pVendor.VendorAddress_PostalCode))
                            sSql = sSql & ",VendorAddress_PostalCode=:VendorAddress_PostalCode"
                        End If
                        If Not pVendor.VendorAddress_Country = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Country", pVendor.VendorAddress_Country))
                            sSql = sSql & ",VendorAddress_Country=:VendorAddress_Country"
                        End If
                        If Not pVendor.VendorAddress_Note = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Note", pVendor.VendorAddress_Note))
                            sSql = sSql & ",VendorAddress_Note=:VendorAddress_Note"
                        End If


                        ' The ship address uses ten parameters of its own, in the same order as
                        ' the vendor address. Their names differ from the VendorAddress names, so
                        ' each placeholder appears once in the text and the parameters match the
                        ' placeholders one for one.
                        If Not pVendor.ShipAddress_Addr1 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", pVendor.ShipAddress_Addr1))
                            sSql = sSql & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        If Not pVendor.ShipAddress_Addr2 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", pVendor.ShipAddress_Addr2))
                            sSql = sSql & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        If Not pVendor.ShipAddress_Addr3 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", pVendor.ShipAddress_Addr3))
                            sSql = sSql & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        If Not pVendor.ShipAddress_Addr4 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", pVendor.ShipAddress_Addr4))
                            sSql = sSql & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        If Not pVendor.ShipAddress_Addr5 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", pVendor.ShipAddress_Addr5))
                            sSql = sSql & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        If Not pVendor.ShipAddress_City = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", pVendor.ShipAddress_City))
                            sSql = sSql & ",ShipAddress_City=:ShipAddress_City"
                        End If
                        If Not pVendor.ShipAddress_State = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", pVendor.ShipAddress_State))
                            sSql = sSql & ",ShipAddress_State=:ShipAddress_State"
                        End If
                        If Not pVendor.ShipAddress_PostalCode = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", pVendor.ShipAddress_PostalCode))
                            sSql = sSql & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        If Not pVendor.ShipAddress_Country = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", pVendor.ShipAddress_Country))
                            sSql = sSql & ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        If Not pVendor.ShipAddress_Note = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", pVendor.ShipAddress_Note))
                            sSql = sSql & ",ShipAddress_Note=:ShipAddress_Note"
                        End If
                        ' Phone through Cc are stored exactly as they arrive, with no format check
                        ' or trimming. A number with spaces or an email with a trailing space is
                        ' written unchanged.
                        If Not pVendor.Phone = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", pVendor.Phone))
                            sSql = sSql & ",Phone=:Phone"
                        End If
                        If Not pVendor.Mobile = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Mobile", pVendor.Mobile))
                            sSql = sSql & ",Mobile=:Mobile"
                        End If
                        If Not pVendor.Pager = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Pager", pVendor.Pager))
                            sSql = sSql & ",Pager=:Pager"
                        End If
                        If Not pVendor.AltPhone = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltPhone", pVendor.AltPhone))
                            sSql = sSql & ",AltPhone=:AltPhone"
                        End If
                        If Not pVendor.Fax = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", pVendor.Fax))
                            sSql = sSql & ",Fax=:Fax"
                        End If
                        If Not pVendor.Email = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", pVendor.Email))
                            sSql = sSql & ",Email=:Email"
                        End If
                        If Not pVendor.Cc = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Cc", pVendor.Cc))
                            sSql = sSql & ",Cc=:Cc"
                        End If
                        ' Contact and AltContact are plain text columns on the vendor row. They
                        ' are separate from the contactsret rows written in the second child pass,
                        ' which come from contactsRetList and not from these two fields.
                        If Not pVendor.Contact = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", pVendor.Contact))
                            sSql = sSql & ",Contact=:Contact"
                        End If
                        If Not pVendor.AltContact = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltContact", pVendor.AltContact))
                            sSql = sSql & ",AltContact=:AltContact"
                        End If
                        If Not pVendor.NameOnCheck = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("NameOnCheck", pVendor.NameOnCheck))
                            sSql = sSql & ",NameOnCheck=:NameOnCheck"
                        End If
                        If Not pVendor.AccountNumber = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", pVendor.AccountNumber))
                            sSql = sSql & ",AccountNumber=:AccountNumber"
                        End If
                        ' Notes here is one text column on the vendor row. The additionalnotesret
                        ' rows are built from AdditionalNotesRetList in the third child pass, and
                        ' this clause neither reads nor changes them.
                        If Not pVendor.Notes = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", pVendor.Notes))
                            sSql = sSql & ",Notes=:Notes"
                        End If
                        ' Each reference, such as VendorTypeRef, TermsRef, BillingRateRef,
                        ' SalesTaxCodeRef or CurrencyRef, is written as two independent columns.
                        ' Nothing here checks that a ListID and its FullName agree or that the
                        ' referenced record exists.
                        If Not pVendor.VendorTypeRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorTypeRef_ListID", pVendor.VendorTypeRef_ListID))
                            sSql = sSql & ",VendorTypeRef_ListID=:VendorTypeRef_ListID"
                        End If
                        If Not pVendor.VendorTypeRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorTypeRef_FullName", pVendor.VendorTypeRef_FullName))
                            sSql = sSql & ",VendorTypeRef_FullName=:VendorTypeRef_FullName"
                        End If
                        If Not pVendor.TermsRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_ListID", pVendor.TermsRef_ListID))
                            sSql = sSql & ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If Not pVendor.TermsRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_FullName", pVendor.TermsRef_FullName))
                            sSql = sSql & ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        If Not pVendor.CreditLimit = "" Then
                            ' Convert.ToDecimal also parses with the current culture. The decimal
                            ' and group separators in CreditLimit must match that culture, or the
                            ' value either fails to parse or is read with a different scale. A
                            ' failure takes the same path as a bad date.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditLimit", Convert.ToDecimal(pVendor.CreditLimit)))
                            sSql = sSql & ",CreditLimit=:CreditLimit"
                        End If
                        If Not pVendor.VendorTaxIdent = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorTaxIdent", pVendor.VendorTaxIdent))
                            sSql = sSql & ",VendorTaxIdent=:VendorTaxIdent"
                        End If
                        If Not pVendor.IsVendorEligibleFor1099 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsVendorEligibleFor1099", pVendor.IsVendorEligibleFor1099))
                            sSql = sSql & ",IsVendorEligibleFor1099=:IsVendorEligibleFor1099"
                        End If
                        If Not pVendor.Balance = "" Then
                            ' Balance goes through the same culture-dependent decimal parse as
                            ' CreditLimit.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Balance", Convert.ToDecimal(pVendor.Balance)))
                            sSql = sSql & ",Balance=:Balance"
                        End If
                        If Not pVendor.BillingRateRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillingRateRef_ListID", pVendor.BillingRateRef_ListID))
                            sSql = sSql & ",BillingRateRef_ListID=:BillingRateRef_ListID"
                        End If
                        If Not pVendor.BillingRateRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillingRateRef_FullName", pVendor.BillingRateRef_FullName))
                            sSql = sSql & ",BillingRateRef_FullName=:BillingRateRef_FullName"
                        End If
                        ' ExternalGUID is bound as text and is not parsed as a Guid, so braces and
                        ' letter case in the source are kept.
                        If Not pVendor.ExternalGUID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", pVendor.ExternalGUID))
                            sSql = sSql & ",ExternalGUID=:ExternalGUID"
                        End If
                        If Not pVendor.SalesTaxCodeRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", pVendor.SalesTaxCodeRef_ListID))
                            sSql = sSql & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If Not pVendor.SalesTaxCodeRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", pVendor.SalesTaxCodeRef_FullName))
                            sSql = sSql & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        If Not pVendor.OpenBalanceDate = "" Then
                            ' OpenBalanceDate is parsed like the timestamps above, so an
                            ' unparseable value fails the whole vendor row and not just this
                            ' column.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OpenBalanceDate", Convert.ToDateTime(pVendor.OpenBalanceDate)))
                            sSql = sSql & ",OpenBalanceDate=:OpenBalanceDate"
                        End If
                        If Not pVendor.CurrencyRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", pVendor.CurrencyRef_ListID))
                            sSql = sSql & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If Not pVendor.CurrencyRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", pVendor.CurrencyRef_FullName))
                            sSql = sSql & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If Not pVendor.SalesTaxCountry = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCountry", pVendor.SalesTaxCountry))
                            sSql = sSql & ",SalesTaxCountry=:SalesTaxCountry"
                        End If
                        ' IsSalesTaxAgency and IsTaxAgency are separate columns, each written from
                        ' its own field. Setting one in the source leaves the other's stored value
                        ' alone.
                        If Not pVendor.IsSalesTaxAgency = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsSalesTaxAgency", pVendor.IsSalesTaxAgency))
                            sSql = sSql & ",IsSalesTaxAgency=:IsSalesTaxAgency"
                        End If
                        If Not pVendor.SalesTaxReturnRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnRef_ListID", pVendor.SalesTaxReturnRef_ListID))
                            sSql = sSql & ",SalesTaxReturnRef_ListID=:SalesTaxReturnRef_ListID"
                        End If
                        If Not pVendor.SalesTaxReturnRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnRef_FullName", pVendor.SalesTaxReturnRef_FullName))
                            sSql = sSql & ",SalesTaxReturnRef_FullName=:SalesTaxReturnRef_FullName"
                        End If
                        ' TaxRegistrationNumber and ReportingPeriod are both bound as strings.
                        ' ReportingPeriod is not parsed as a date or a number.
                        If Not pVendor.TaxRegistrationNumber = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxRegistrationNumber", pVendor.TaxRegistrationNumber))
                            sSql = sSql & ",TaxRegistrationNumber=:TaxRegistrationNumber"
                        End If
                        If Not pVendor.ReportingPeriod = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReportingPeriod", pVendor.ReportingPeriod))
                            sSql = sSql & ",ReportingPeriod=:ReportingPeriod"
                        End If
                        ' The purchase and sales tax settings form two parallel groups of three
                        ' fields: a flag, an account ListID and an account FullName. Each of the
                        ' six is tested on its own, so a vendor can change the purchase flag
                        ' without touching the purchase account.
                        If Not pVendor.IsTaxTrackedOnPurchases = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxTrackedOnPurchases", pVendor.IsTaxTrackedOnPurchases))
                            sSql = sSql & ",IsTaxTrackedOnPurchases=:IsTaxTrackedOnPurchases"
                        End If
                        If Not pVendor.TaxOnPurchasesAccountRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnPurchasesAccountRef_ListID", pVendor.TaxOnPurchasesAccountRef_ListID))
                            sSql = sSql & ",TaxOnPurchasesAccountRef_ListID=:TaxOnPurchasesAccountRef_ListID"
                        End If
                        If Not pVendor.TaxOnPurchasesAccountRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnPurchasesAccountRef_FullName", pVendor.TaxOnPurchasesAccountRef_FullName))
                            sSql = sSql & ",TaxOnPurchasesAccountRef_FullName=:TaxOnPurchasesAccountRef_FullName"
                        End If
                        If Not pVendor.IsTaxTrackedOnSales = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxTrackedOnSales", pVendor.IsTaxTrackedOnSales))
                            sSql = sSql & ",IsTaxTrackedOnSales=:IsTaxTrackedOnSales"
                        End If
                        If Not pVendor.TaxOnSalesAccountRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnSalesAccountRef_ListID", pVendor.TaxOnSalesAccountRef_ListID))
                            sSql = sSql & ",TaxOnSalesAccountRef_ListID=:TaxOnSalesAccountRef_ListID"
                        End If
                        If Not pVendor.TaxOnSalesAccountRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnSalesAccountRef_FullName", pVendor.TaxOnSalesAccountRef_FullName))
                            sSql = sSql & ",TaxOnSalesAccountRef_FullName=:TaxOnSalesAccountRef_FullName"
                        End If
                        If Not pVendor.IsTaxOnTax = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxOnTax", pVendor.IsTaxOnTax))
                            sSql = sSql & ",IsTaxOnTax=:IsTaxOnTax"
                        End If
                        ' On update the custom fields keep the skip-if-empty rule, so an empty
                        ' custom field leaves the stored value untouched. The INSERT path writes
                        ' NULL for the same empty field.
                        If Not pVendor.CustomField1 = "" Then
                            ' Each custom field has its own SET clause, so this block adds between
                            ' zero and fifteen clauses. A vendor whose only non-empty custom field
                            ' is CustomField3 changes that column and leaves the other fourteen
                            ' stored values as they were.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pVendor.CustomField1))
                            sSql = sSql & ",CustomField1=:CustomField1"
                        End If
                        If Not pVendor.CustomField2 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pVendor.CustomField2))
                            sSql = sSql & ",CustomField2=:CustomField2"
                        End If
                        If Not pVendor.CustomField3 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pVendor.CustomField3))
                            sSql = sSql & ",CustomField3=:CustomField3"
                        End If
                        If Not pVendor.CustomField4 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pVendor.CustomField4))
                            sSql = sSql & ",CustomField4=:CustomField4"
                        End If
                        If Not pVendor.CustomField5 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pVendor.CustomField5))
                            sSql = sSql & ",CustomField5=:CustomField5"
                        End If
                        If Not pVendor.CustomField6 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pVendor.CustomField6))
                            sSql = sSql & ",CustomField6=:CustomField6"
                        End If
                        If Not pVendor.CustomField7 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pVendor.CustomField7))
                            sSql = sSql & ",CustomField7=:CustomField7"
                        End If
                        If Not pVendor.CustomField8 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pVendor.CustomField8))
                            sSql = sSql & ",CustomField8=:CustomField8"
                        End If
                        If Not pVendor.CustomField9 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pVendor.CustomField9))
                            sSql = sSql & ",CustomField9=:CustomField9"
                        End If
                        If Not pVendor.CustomField10 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pVendor.CustomField10))
                            sSql = sSql & ",CustomField10=:CustomField10"
                        End If
                        If Not pVendor.CustomField11 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pVendor.CustomField11))
                            sSql = sSql & ",CustomField11=:CustomField11"
                        End If
                        If Not pVendor.CustomField12 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pVendor.CustomField12))
                            sSql = sSql & ",CustomField12=:CustomField12"
                        End If
                        If Not pVendor.CustomField13 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pVendor.CustomField13))
                            sSql = sSql & ",CustomField13=:CustomField13"
                        End If
                        If Not pVendor.CustomField14 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pVendor.CustomField14))
                            sSql = sSql & ",CustomField14=:CustomField14"
                        End If
                        If Not pVendor.CustomField15 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pVendor.CustomField15))
                            sSql = sSql & ",CustomField15=:CustomField15"
                        End If
                        ' UserData follows the skip-if-empty rule. A stored UserData therefore
                        ' survives an update from a vendor that has none.
                        If Not pVendor.UserData = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", pVendor.UserData))
                            sSql = sSql & ",UserData=:UserData"
                        End If
                        ' For example, "UPDATE vendor Set ,Name=:Name,Phone=:Phone" becomes
                        ' "UPDATE vendor Set Name=:Name,Phone=:Phone". When TimeCreated was set,
                        ' the text has no such prefix and this call changes nothing. When no field
                        ' at all is non-empty, the text stays "UPDATE vendor Set " with no
                        ' assignment, so executing it raises an Oracle error and the vendor goes
                        ' to the Catch.
                        sSql = sSql.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")
                        ' When the count ran for this vendor, an empty ListID already gave a count
                        ' of 0 and sent the vendor to INSERT. This test can only be false here
                        ' when cnt was carried over from an earlier vendor.
                        If Not pVendor.ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", pVendor.ListID))
                            ' ListID is the only filter on this UPDATE, and the WHERE clause is
                            ' appended only when ListID is non-empty. A vendor that reaches this
                            ' branch therefore needs a ListID for the statement to be limited to
                            ' its own row.
                            sSql = sSql & " WHERE ListID=:ListID"
                        End If
                        ' Nothing in this method opens or closes oConnOracle, so it has to be open
                        ' before the call. Every statement built here, from the count query and
                        ' the vendor writes to all child inserts, runs on that one connection.
                        .Connection = oConnOracle
                        ' CommandType.Text sends the text as a plain SQL statement, and the
                        ' placeholders in it are Oracle bind variables marked by a leading colon.
                        .CommandType = CommandType.Text
                        ' CommandText is set only now because the text is built in the same pass
                        ' that adds the parameters. A parameter added after this line without a
                        ' matching placeholder in sSql would leave the command with more
                        ' parameters than bind variables.
                        .CommandText = sSql
                    End With
                    ' The counters move only after ExecuteNonQuery returns. A failing statement
                    ' throws before the increment, so gRowsUpdated and gRowsAdded count only
                    ' statements that ran. An update that matched several rows still counts as
                    ' one.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' gRowsUpdated and gRowsAdded are only ever increased in this method, never
                    ' reset, so RecordEvent reports their sum including what they held on entry.
                    ' The count is per statement: the return value of ExecuteNonQuery, the number
                    ' of rows changed, is not read. An UPDATE that changed no row still adds one.
                    gRowsUpdated += 1

                Else

                    ' These buffers are declared once for the whole method. Without this reset,
                    ' the column list of the previous insert, from any vendor or child table,
                    ' would carry into this one.
                    sqlColumns = ""
                    sqlValues = ""
                    ' The opening parenthesis is already part of this text, and the closing part
                    ' with VALUES is added only after the last column. Nothing in between may
                    ' append to sSql directly.
                    sSql = "INSERT INTO vendor ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    ' Binding is positional here too, because BindByName keeps its default of
                    ' False. Each Add must stay next to the column name and placeholder appended
                    ' with it, so the three lists stay in the same order.
                    With commandOracle
                        .Parameters.Clear()
                        ' Whenever the count ran, a vendor with an empty ListID lands on this
                        ' path, because such a ListID counts 0. Its column list then begins with a
                        ' comma, as in "INSERT INTO vendor ( ,CustomField1", and the database
                        ' rejects the statement, sending the vendor to the Catch.
                        If Not pVendor.ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", pVendor.ListID))
                            ' ListID is the only column appended without a leading comma. The
                            ' column list and the value list are well formed only when ListID is
                            ' non-empty.
                            sqlColumns = sqlColumns & "ListID"
                            sqlValues = sqlValues & ":ListID"
                        End If
                        ' This path has no Replace step, because ListID is the column expected to
                        ' open the list. A new vendor without TimeCreated simply leaves that
                        ' column out.
                        If Not pVendor.TimeCreated = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(pVendor.TimeCreated)))
                            sqlColumns = sqlColumns & ",TimeCreated"
                            sqlValues = sqlValues & ",:TimeCreated"
                        End If
                        If Not pVendor.TimeModified = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(pVendor.TimeModified)))
                            sqlColumns = sqlColumns & ",TimeModified"
                            sqlValues = sqlValues & ",:TimeModified"
                        End If

                        If Not pVendor.EditSequence = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", pVendor.EditSequence))
                            sqlColumns = sqlColumns & ",EditSequence"
                            sqlValues = sqlValues & ",:EditSequence"
                        End If
                        ' Trace for a vendor with ListID, TimeCreated and Name set: after this
                        ' block sqlColumns is "ListID,TimeCreated,Name" and sqlValues is
                        ' ":ListID,:TimeCreated,:Name". The command holds three parameters in that
                        ' order.
                        If Not pVendor.Name = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", pVendor.Name))
                            sqlColumns = sqlColumns & ",Name"
                            sqlValues = sqlValues & ",:Name"
                        End If
                        If Not pVendor.IsActive = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", pVendor.IsActive))
                            sqlColumns = sqlColumns & ",IsActive"
                            sqlValues = sqlValues & ",:IsActive"
                        End If
                        If Not pVendor.ClassRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_ListID", pVendor.ClassRef_ListID))
                            sqlColumns = sqlColumns & ",ClassRef_ListID"
                            sqlValues = sqlValues & ",:ClassRef_ListID"
                        End If
                        If Not pVendor.ClassRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ClassRef_FullName", pVendor.ClassRef_FullName))
                            sqlColumns = sqlColumns & ",ClassRef_FullName"
                            sqlValues = sqlValues & ",:ClassRef_FullName"
                        End If
                        If Not pVendor.IsTaxAgency = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxAgency", pVendor.IsTaxAgency))
                            sqlColumns = sqlColumns & ",IsTaxAgency"
                            sqlValues = sqlValues & ",:IsTaxAgency"
                        End If
                        ' The INSERT tests the same fields in the same order as the UPDATE. A
                        ' field added to only one of the two branches would be written either for
                        ' new vendors or for existing ones, but not for both.
                        If Not pVendor.CompanyName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", pVendor.CompanyName))
                            sqlColumns = sqlColumns & ",CompanyName"
                            sqlValues = sqlValues & ",:CompanyName"
                        End If
                        If Not pVendor.Salutation = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", pVendor.Salutation))
                            sqlColumns = sqlColumns & ",Salutation"
                            sqlValues = sqlValues & ",:Salutation"
                        End If
                        If Not pVendor.FirstName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", pVendor.FirstName))
                            sqlColumns = sqlColumns & ",FirstName"
                            sqlValues = sqlValues & ",:FirstName"
                        End If
                        If Not pVendor.MiddleName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", pVendor.MiddleName))
                            sqlColumns = sqlColumns & ",MiddleName"
                            sqlValues = sqlValues & ",:MiddleName"
                        End If
                        If Not pVendor.LastName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", pVendor.LastName))
                            sqlColumns = sqlColumns & ",LastName"
                            sqlValues = sqlValues & ",:LastName"
                        End If
                        If Not pVendor.JobTitle = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("JobTitle", pVendor.JobTitle))
                            sqlColumns = sqlColumns & ",JobTitle"
                            sqlValues = sqlValues & ",:JobTitle"
                        End If
                        If Not pVendor.VendorAddress_Addr1 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr1", pVendor.VendorAddress_Addr1))
                            sqlColumns = sqlColumns & ",VendorAddress_Addr1"
                            sqlValues = sqlValues & ",:VendorAddress_Addr1"
                        End If
                        If Not pVendor.VendorAddress_Addr2 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr2", pVendor.VendorAddress_Addr2))
                            sqlColumns = sqlColumns & ",VendorAddress_Addr2"
                            sqlValues = sqlValues & ",:VendorAddress_Addr2"
                        End If
                        If Not pVendor.VendorAddress_Addr3 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr3", pVendor.VendorAddress_Addr3))
                            sqlColumns = sqlColumns & ",VendorAddress_Addr3"
                            sqlValues = sqlValues & ",:VendorAddress_Addr3"
                        End If
                        If Not pVendor.VendorAddress_Addr4 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr4", pVendor.VendorAddress_Addr4))
                            sqlColumns = sqlColumns & ",VendorAddress_Addr4"
                            sqlValues = sqlValues & ",:VendorAddress_Addr4"
                        End If

                        If Not pVendor.VendorAddress_Addr5 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Addr5", pVendor.VendorAddress_Addr5))
                            sqlColumns = sqlColumns & ",VendorAddress_Addr5"
                            sqlValues = sqlValues & ",:VendorAddress_Addr5"
                        End If
                        If Not pVendor.VendorAddress_City = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_City", pVendor.VendorAddress_City))
                            sqlColumns = sqlColumns & ",VendorAddress_City"
                            sqlValues = sqlValues & ",:VendorAddress_City"
                        End If
                        If Not pVendor.VendorAddress_State = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_State", pVendor.VendorAddress_State))
                            sqlColumns = sqlColumns & ",VendorAddress_State"
                            sqlValues = sqlValues & ",:VendorAddress_State"
                        End If
                        If Not pVendor.VendorAddress_PostalCode = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_PostalCode", pVendor.VendorAddress_PostalCode))
                            sqlColumns = sqlColumns & ",VendorAddress_PostalCode"
                            sqlValues = sqlValues & ",:VendorAddress_PostalCode"
                        End If
                        If Not pVendor.VendorAddress_Country = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Country", pVendor.VendorAddress_Country))
                            sqlColumns = sqlColumns & ",VendorAddress_Country"
                            sqlValues = sqlValues & ",:VendorAddress_Country"
                        End If
                        If Not pVendor.VendorAddress_Note = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorAddress_Note", pVendor.VendorAddress_Note))
                            sqlColumns = sqlColumns & ",VendorAddress_Note"
                            sqlValues = sqlValues & ",:VendorAddress_Note"
                        End If


                        If Not pVendor.ShipAddress_Addr1 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr1", pVendor.ShipAddress_Addr1))
                            sqlColumns = sqlColumns & ",ShipAddress_Addr1"
                            sqlValues = sqlValues & ",:ShipAddress_Addr1"
                        End If
                        If Not pVendor.ShipAddress_Addr2 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr2", pVendor.ShipAddress_Addr2))
                            sqlColumns = sqlColumns & ",ShipAddress_Addr2"
                            sqlValues = sqlValues & ",:ShipAddress_Addr2"
                        End If
                        If Not pVendor.ShipAddress_Addr3 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr3", pVendor.ShipAddress_Addr3))
                            sqlColumns = sqlColumns & ",ShipAddress_Addr3"
                            sqlValues = sqlValues & ",:ShipAddress_Addr3"
                        End If
                        If Not pVendor.ShipAddress_Addr4 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr4", pVendor.ShipAddress_Addr4))
                            sqlColumns = sqlColumns & ",ShipAddress_Addr4"
                            sqlValues = sqlValues & ",:ShipAddress_Addr4"
                        End If
                        If Not pVendor.ShipAddress_Addr5 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Addr5", pVendor.ShipAddress_Addr5))
                            sqlColumns = sqlColumns & ",ShipAddress_Addr5"
                            sqlValues = sqlValues & ",:ShipAddress_Addr5"
                        End If
                        If Not pVendor.ShipAddress_City = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_City", pVendor.ShipAddress_City))
                            sqlColumns = sqlColumns & ",ShipAddress_City"
                            sqlValues = sqlValues & ",:ShipAddress_City"
                        End If
                        If Not pVendor.ShipAddress_State = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_State", pVendor.ShipAddress_State))
                            sqlColumns = sqlColumns & ",ShipAddress_State"
                            sqlValues = sqlValues & ",:ShipAddress_State"
                        End If
                        If Not pVendor.ShipAddress_PostalCode = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_PostalCode", pVendor.ShipAddress_PostalCode))
                            sqlColumns = sqlColumns & ",ShipAddress_PostalCode"
                            sqlValues = sqlValues & ",:ShipAddress_PostalCode"
                        End If
                        If Not pVendor.ShipAddress_Country = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Country", pVendor.ShipAddress_Country))
                            sqlColumns = sqlColumns & ",ShipAddress_Country"
                            sqlValues = sqlValues & ",:ShipAddress_Country"
                        End If
                        If Not pVendor.ShipAddress_Note = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ShipAddress_Note", pVendor.ShipAddress_Note))
                            sqlColumns = sqlColumns & ",ShipAddress_Note"
                            sqlValues = sqlValues & ",:ShipAddress_Note"
                        End If
                        If Not pVendor.Phone = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", pVendor.Phone))
                            sqlColumns = sqlColumns & ",Phone"
                            sqlValues = sqlValues & ",:Phone"
                        End If
                        If Not pVendor.Mobile = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Mobile", pVendor.Mobile))
                            sqlColumns = sqlColumns & ",Mobile"
                            sqlValues = sqlValues & ",:Mobile"
                        End If
                        If Not pVendor.Pager = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Pager", pVendor.Pager))
                            sqlColumns = sqlColumns & ",Pager"
                            sqlValues = sqlValues & ",:Pager"
                        End If
                        If Not pVendor.AltPhone = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltPhone", pVendor.AltPhone))
                            sqlColumns = sqlColumns & ",AltPhone"
                            sqlValues = sqlValues & ",:AltPhone"
                        End If
                        If Not pVendor.Fax = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", pVendor.Fax))
                            sqlColumns = sqlColumns & ",Fax"
                            sqlValues = sqlValues & ",:Fax"
                        End If
                        If Not pVendor.Email = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", pVendor.Email))
                            sqlColumns = sqlColumns & ",Email"
                            sqlValues = sqlValues & ",:Email"
                        End If
                        If Not pVendor.Cc = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Cc", pVendor.Cc))
                            sqlColumns = sqlColumns & ",Cc"
                            sqlValues = sqlValues & ",:Cc"
                        End If
                        If Not pVendor.Contact = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", pVendor.Contact))
                            sqlColumns = sqlColumns & ",Contact"
                            sqlValues = sqlValues & ",:Contact"
                        End If
                        If Not pVendor.AltContact = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltContact", pVendor.AltContact))
                            sqlColumns = sqlColumns & ",AltContact"
                            sqlValues = sqlValues & ",:AltContact"
                        End If
                        ' NameOnCheck is a column of its own and is not derived from Name or
                        ' CompanyName here. A new vendor without it gets nothing from this
                        ' statement for that column.
                        If Not pVendor.NameOnCheck = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("NameOnCheck", pVendor.NameOnCheck))
                            sqlColumns = sqlColumns & ",NameOnCheck"
                            sqlValues = sqlValues & ",:NameOnCheck"
                        End If
                        If Not pVendor.AccountNumber = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", pVendor.AccountNumber))
                            sqlColumns = sqlColumns & ",AccountNumber"
                            sqlValues = sqlValues & ",:AccountNumber"
                        End If
                        If Not pVendor.Notes = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", pVendor.Notes))
                            sqlColumns = sqlColumns & ",Notes"
                            sqlValues = sqlValues & ",:Notes"
                        End If
                        If Not pVendor.VendorTypeRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorTypeRef_ListID", pVendor.VendorTypeRef_ListID))
                            sqlColumns = sqlColumns & ",VendorTypeRef_ListID"
                            sqlValues = sqlValues & ",:VendorTypeRef_ListID"
                        End If
                        If Not pVendor.VendorTypeRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorTypeRef_FullName", pVendor.VendorTypeRef_FullName))
                            sqlColumns = sqlColumns & ",VendorTypeRef_FullName"
                            sqlValues = sqlValues & ",:VendorTypeRef_FullName"
                        End If
                        If Not pVendor.TermsRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_ListID", pVendor.TermsRef_ListID))
                            sqlColumns = sqlColumns & ",TermsRef_ListID"
                            sqlValues = sqlValues & ",:TermsRef_ListID"
                        End If
                        If Not pVendor.TermsRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TermsRef_FullName", pVendor.TermsRef_FullName))
                            sqlColumns = sqlColumns & ",TermsRef_FullName"
                            sqlValues = sqlValues & ",:TermsRef_FullName"
                        End If
                        ' A worked case of the culture rule: under a culture that groups digits
                        ' with "." and marks decimals with ",", the text "12.5" is read as 125
                        ' rather than 12.5. The new row stores that value.
                        If Not pVendor.CreditLimit = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CreditLimit", Convert.ToDecimal(pVendor.CreditLimit)))
                            sqlColumns = sqlColumns & ",CreditLimit"
                            sqlValues = sqlValues & ",:CreditLimit"
                        End If
                        If Not pVendor.VendorTaxIdent = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("VendorTaxIdent", pVendor.VendorTaxIdent))
                            sqlColumns = sqlColumns & ",VendorTaxIdent"
                            sqlValues = sqlValues & ",:VendorTaxIdent"
                        End If
                        If Not pVendor.IsVendorEligibleFor1099 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsVendorEligibleFor1099", pVendor.IsVendorEligibleFor1099))
                            sqlColumns = sqlColumns & ",IsVendorEligibleFor1099"
                            sqlValues = sqlValues & ",:IsVendorEligibleFor1099"
                        End If
                        If Not pVendor.Balance = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Balance", Convert.ToDecimal(pVendor.Balance)))
                            sqlColumns = sqlColumns & ",Balance"
                            sqlValues = sqlValues & ",:Balance"
                        End If
                        If Not pVendor.BillingRateRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillingRateRef_ListID", pVendor.BillingRateRef_ListID))
                            sqlColumns = sqlColumns & ",BillingRateRef_ListID"
                            sqlValues = sqlValues & ",:BillingRateRef_ListID"
                        End If
                        If Not pVendor.BillingRateRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("BillingRateRef_FullName", pVendor.BillingRateRef_FullName))
                            sqlColumns = sqlColumns & ",BillingRateRef_FullName"
                            sqlValues = sqlValues & ",:BillingRateRef_FullName"
                        End If
                        If Not pVendor.ExternalGUID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", pVendor.ExternalGUID))
                            sqlColumns = sqlColumns & ",ExternalGUID"
                            sqlValues = sqlValues & ",:ExternalGUID"
                        End If
                        If Not pVendor.SalesTaxCodeRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_ListID", pVendor.SalesTaxCodeRef_ListID))
                            sqlColumns = sqlColumns & ",SalesTaxCodeRef_ListID"
                            sqlValues = sqlValues & ",:SalesTaxCodeRef_ListID"
                        End If
                        If Not pVendor.SalesTaxCodeRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCodeRef_FullName", pVendor.SalesTaxCodeRef_FullName))
                            sqlColumns = sqlColumns & ",SalesTaxCodeRef_FullName"
                            sqlValues = sqlValues & ",:SalesTaxCodeRef_FullName"
                        End If
                        ' OpenBalanceDate is parsed with the current culture on insert as well. A
                        ' day-first and a month-first culture read the same numeric date text
                        ' differently, so the stored date depends on the culture of the process
                        ' running this code.
                        If Not pVendor.OpenBalanceDate = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OpenBalanceDate", Convert.ToDateTime(pVendor.OpenBalanceDate)))
                            sqlColumns = sqlColumns & ",OpenBalanceDate"
                            sqlValues = sqlValues & ",:OpenBalanceDate"
                        End If
                        If Not pVendor.CurrencyRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_ListID", pVendor.CurrencyRef_ListID))
                            sqlColumns = sqlColumns & ",CurrencyRef_ListID"
                            sqlValues = sqlValues & ",:CurrencyRef_ListID"
                        End If
                        If Not pVendor.CurrencyRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CurrencyRef_FullName", pVendor.CurrencyRef_FullName))
                            sqlColumns = sqlColumns & ",CurrencyRef_FullName"
                            sqlValues = sqlValues & ",:CurrencyRef_FullName"
                        End If
                        If Not pVendor.SalesTaxCountry = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxCountry", pVendor.SalesTaxCountry))
                            sqlColumns = sqlColumns & ",SalesTaxCountry"
                            sqlValues = sqlValues & ",:SalesTaxCountry"
                        End If
                        If Not pVendor.IsSalesTaxAgency = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsSalesTaxAgency", pVendor.IsSalesTaxAgency))
                            sqlColumns = sqlColumns & ",IsSalesTaxAgency"
                            sqlValues = sqlValues & ",:IsSalesTaxAgency"
                        End If
                        If Not pVendor.SalesTaxReturnRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnRef_ListID", pVendor.SalesTaxReturnRef_ListID))
                            sqlColumns = sqlColumns & ",SalesTaxReturnRef_ListID"
                            sqlValues = sqlValues & ",:SalesTaxReturnRef_ListID"
                        End If
                        If Not pVendor.SalesTaxReturnRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SalesTaxReturnRef_FullName", pVendor.SalesTaxReturnRef_FullName))
                            sqlColumns = sqlColumns & ",SalesTaxReturnRef_FullName"
                            sqlValues = sqlValues & ",:SalesTaxReturnRef_FullName"
                        End If
                        If Not pVendor.TaxRegistrationNumber = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxRegistrationNumber", pVendor.TaxRegistrationNumber))
                            sqlColumns = sqlColumns & ",TaxRegistrationNumber"
                            sqlValues = sqlValues & ",:TaxRegistrationNumber"
                        End If
                        If Not pVendor.ReportingPeriod = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ReportingPeriod", pVendor.ReportingPeriod))
                            sqlColumns = sqlColumns & ",ReportingPeriod"
                            sqlValues = sqlValues & ",:ReportingPeriod"
                        End If
                        If Not pVendor.IsTaxTrackedOnPurchases = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxTrackedOnPurchases", pVendor.IsTaxTrackedOnPurchases))
                            sqlColumns = sqlColumns & ",IsTaxTrackedOnPurchases"
                            sqlValues = sqlValues & ",:IsTaxTrackedOnPurchases"
                        End If
                        If Not pVendor.TaxOnPurchasesAccountRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnPurchasesAccountRef_ListID", pVendor.TaxOnPurchasesAccountRef_ListID))
                            sqlColumns = sqlColumns & ",TaxOnPurchasesAccountRef_ListID"
                            sqlValues = sqlValues & ",:TaxOnPurchasesAccountRef_ListID"
                        End If
                        If Not pVendor.TaxOnPurchasesAccountRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnPurchasesAccountRef_FullName", pVendor.TaxOnPurchasesAccountRef_FullName))
                            sqlColumns = sqlColumns & ",TaxOnPurchasesAccountRef_FullName"
                            sqlValues = sqlValues & ",:TaxOnPurchasesAccountRef_FullName"
                        End If
                        If Not pVendor.IsTaxTrackedOnSales = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxTrackedOnSales", pVendor.IsTaxTrackedOnSales))
                            sqlColumns = sqlColumns & ",IsTaxTrackedOnSales"
                            sqlValues = sqlValues & ",:IsTaxTrackedOnSales"
                        End If
                        If Not pVendor.TaxOnSalesAccountRef_ListID = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnSalesAccountRef_ListID", pVendor.TaxOnSalesAccountRef_ListID))
                            sqlColumns = sqlColumns & ",TaxOnSalesAccountRef_ListID"
                            sqlValues = sqlValues & ",:TaxOnSalesAccountRef_ListID"
                        End If
                        If Not pVendor.TaxOnSalesAccountRef_FullName = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TaxOnSalesAccountRef_FullName", pVendor.TaxOnSalesAccountRef_FullName))
                            sqlColumns = sqlColumns & ",TaxOnSalesAccountRef_FullName"
                            sqlValues = sqlValues & ",:TaxOnSalesAccountRef_FullName"
                        End If
                        If Not pVendor.IsTaxOnTax = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsTaxOnTax", pVendor.IsTaxOnTax))
                            sqlColumns = sqlColumns & ",IsTaxOnTax"
                            sqlValues = sqlValues & ",:IsTaxOnTax"
                        End If
                        ' The fifteen custom fields are the only columns this INSERT always lists.
                        ' An empty value is bound as DBNull, so the column receives NULL rather
                        ' than any default defined on it. Every other column here is left out when
                        ' empty and so gets whatever the table supplies.
                        If Not pVendor.CustomField1 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", pVendor.CustomField1))
                        Else
                            ' Convert.DBNull is DBNull.Value, so this parameter carries a database
                            ' NULL. The parameter is still added, because its column and
                            ' placeholder are appended below whether or not the field has a value.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField1", Convert.DBNull))

                        End If
                        ' Because every custom column is listed, a vendor with only ListID set
                        ' still gives 16 columns, 16 placeholders and 16 parameters. A vendor with
                        ' every field set gives 92 of each: ListID, 75 optional fields, 15 custom
                        ' fields and UserData.
                        sqlColumns = sqlColumns & ",CustomField1"
                        sqlValues = sqlValues & ",:CustomField1"
                        If Not pVendor.CustomField2 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", pVendor.CustomField2))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField2", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField2"
                        sqlValues = sqlValues & ",:CustomField2"
                        If Not pVendor.CustomField3 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", pVendor.CustomField3))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField3", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField3"
                        sqlValues = sqlValues & ",:CustomField3"
                        If Not pVendor.CustomField4 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", pVendor.CustomField4))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField4", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField4"
                        sqlValues = sqlValues & ",:CustomField4"
                        If Not pVendor.CustomField5 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", pVendor.CustomField5))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField5", Convert.DBNull))
                        End If

                        sqlColumns = sqlColumns & ",CustomField5"
                        sqlValues = sqlValues & ",:CustomField5"
                        If Not pVendor.CustomField6 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", pVendor.CustomField6))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField6", Convert.DBNull))
                        End If
                        sqlColumns = sqlColumns & ",CustomField6"
                        sqlValues = sqlValues & ",:CustomField6"
                        If Not pVendor.CustomField7 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", pVendor.CustomField7))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField7", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField7"
                        sqlValues = sqlValues & ",:CustomField7"
                        If Not pVendor.CustomField8 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", pVendor.CustomField8))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField8", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField8"
                        sqlValues = sqlValues & ",:CustomField8"
                        If Not pVendor.CustomField9 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", pVendor.CustomField9))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField9", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField9"
                        sqlValues = sqlValues & ",:CustomField9"
                        If Not pVendor.CustomField10 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", pVendor.CustomField10))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField10", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField10"
                        sqlValues = sqlValues & ",:CustomField10"
                        If Not pVendor.CustomField11 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", pVendor.CustomField11))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField11", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField11"
                        sqlValues = sqlValues & ",:CustomField11"
                        If Not pVendor.CustomField12 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", pVendor.CustomField12))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField12", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField12"
                        sqlValues = sqlValues & ",:CustomField12"
                        If Not pVendor.CustomField13 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", pVendor.CustomField13))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField13", Convert.DBNull))
                        End If
                        sqlColumns = sqlColumns & ",CustomField13"
                        sqlValues = sqlValues & ",:CustomField13"
                        If Not pVendor.CustomField14 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", pVendor.CustomField14))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField14", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField14"
                        sqlValues = sqlValues & ",:CustomField14"
                        If Not pVendor.CustomField15 = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", pVendor.CustomField15))
                        Else
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CustomField15", Convert.DBNull))

                        End If
                        sqlColumns = sqlColumns & ",CustomField15"
                        sqlValues = sqlValues & ",:CustomField15"
                        ' UserData is the last column and is left out when empty, so the table
                        ' supplies its value in that case. No LSData column is named on insert.
                        If Not pVendor.UserData = "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", pVendor.UserData))
                            sqlColumns = sqlColumns & ",UserData"
                            sqlValues = sqlValues & ",:UserData"
                        End If
                        ' For a vendor with only ListID and Name set, this gives "INSERT INTO
                        ' vendor ( ListID,Name,CustomField1,…,CustomField15 ) VALUES (
                        ' :ListID,:Name,:CustomField1,…,:CustomField15 )". The custom fields
                        ' appear because they are always listed.
                        sSql = sSql & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSql
                    End With
                    ' If the existence check was skipped and the ListID is already stored, this
                    ' INSERT is still attempted. Whether it fails then depends on the constraints
                    ' on the vendor table. A failure is logged and the loop continues.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' With the existence check running, a ListID that appears twice in the list is
                    ' inserted here on its first occurrence and counted in gRowsAdded. On its
                    ' second occurrence the count finds it, and it is updated and counted in
                    ' gRowsUpdated.
                    gRowsAdded += 1

                End If
                ' Progress is reported as rows written so far out of gtotalRecord. Vendors that
                ' throw are never counted, so the last event can fall short of the total. For
                ' example, 100 records with 2 failures end at 98 of 100.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These sums only include vendors that reach this point without an exception. They
                ' are later used as the totals in the child progress events. The child passes
                ' still walk the whole list, so child rows are written even for a vendor whose own
                ' row failed.
                additionalContactCount += pVendor.additionalContactList.Count
                ' Each list is read through .Count, so a list that is Nothing throws at its line.
                ' By then the vendor's row has already been written and counted. The Catch logs a
                ' vendor whose row is stored, and some or all of that vendor's child counts are
                ' left out of the totals.
                additionalNotesRetCount += pVendor.AdditionalNotesRetList.Count
                contactsRetCount += pVendor.contactsRetList.Count
                prefillAccountRetCount += pVendor.prefillAccountRetList.Count
            Catch ex As Exception
                ' The Catch disposes whatever command commandOracle last held. For a failure in
                ' the count query, or while this vendor's statement was being built or run, that
                ' is this vendor's command. After a statement has run and been disposed above, it
                ' is that already disposed command.
                commandOracle.Dispose()
                ' The log includes whatever SQL text was built for this vendor. sSql is reset at
                ' the top of each iteration, so it never carries an earlier vendor's statement. It
                ' is empty when the failure came from the existence check or from parsing before
                ' the text was started. After logging, the loop moves on to the next vendor.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & pVendor.ListID & ". " & sSql & " " & ex.Message, gMyName, False)
                ' The failure is reported twice. The log entry carries the ListID and SQL text,
                ' and NewError receives TableNameQB, a fixed context string and the exception
                ' message.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next

        ' Child tables are written only after every vendor row has been tried. Each table gets its
        ' own pass over the whole list, in this order: additional contacts, contacts with their
        ' nested additional contacts, notes, and prefill accounts.
        If gSupportSubTablesPopulate Then
            ' Each child pass reads the list again, in the same order as the main loop. In this
            ' pass a vendor that appears twice has its child rows deleted and rewritten twice. It
            ' ends with the rows of its last occurrence, or none if that occurrence has an empty
            ' list.
            For Each objVendor In _vendorList
                ' A vendor with an empty list only has the child rows it already has in the
                ' database for this table deleted, in the Else branch below.
                If objVendor.additionalContactList.Count > 0 Then
                    ' Each vendor's block has its own Try, so a failure in one vendor's child rows
                    ' is logged and the pass goes on with the next vendor. The Else branch below
                    ' is outside this Try.
                    Try
                        ' This status is raised before the cancel check, so when a cancel stops
                        ' the pass here, this table's status is the last one listeners received.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' Cancel is checked before the delete, so cancelling never removes a
                        ' vendor's child rows without trying to insert their replacements.
                        ' Cancelling also skips every pass that has not started yet.
                        If gCancel = True Then
                            ' The cancel check is reached only for vendors with a non-empty list.
                            ' Vendors with an empty list take the Else branch and never read
                            ' gCancel. After a cancel request, a run of such vendors still has its
                            ' stored rows deleted until the next vendor with additional contacts
                            ' reaches this check.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete existing child data before adding new
                        DeleteChildRecordFromDB("additionalcontactret", objVendor.ListID)
                        ' By this point the delete has already run. Nothing in this block puts the
                        ' delete and the inserts below in a single transaction. If an insert
                        ' fails, the vendor keeps only the rows inserted before the failure, and
                        ' the Catch logs it and moves on to the next vendor.
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        ' The same status was raised before the cancel check, so each vendor that
                        ' gets past the delete raises it twice, once on each side of the delete.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        Dim sId As Long = 0
                        For Each objLine In objVendor.additionalContactList
                            ' Worked case: with two vendors holding three lines each,
                            ' additionalContactCount is 6. The events carry 1, 2, 3 and then 1, 2,
                            ' 3 again, each time with 6 as the total.
                            sId += 1
                            ' sId restarts at 1 for each vendor, but the total passed with it is
                            ' the count for this list summed across all vendors in the main loop.
                            RaiseEvent ChildRecordEvent(sId, additionalContactCount)
                            ' These are reset for every line, because each line is its own
                            ' statement with its own parameters.
                            sqlColumns = ""
                            sqlValues = ""
                            sSql = "INSERT INTO additionalcontactret ( "
                            ' A new command is made for each line and disposed after it runs.
                            ' commandOracle is overwritten each time, so after a failure the Catch
                            ' disposes the command of the line that failed.
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ContactName is the only column appended without a leading comma.
                                ' The column list and value list are well formed only when
                                ' ContactName is non-empty.
                                If Not objLine.ContactName = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ContactName", objLine.ContactName))
                                    sqlColumns = sqlColumns & "ContactName"
                                    sqlValues = sqlValues & ":ContactName"
                                End If
                                If Not objLine.ContactValue = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ContactValue", objLine.ContactValue))
                                    sqlColumns = sqlColumns & ",ContactValue"
                                    sqlValues = sqlValues & ",:ContactValue"
                                End If

                                ' PARENT_IDKEY is written only as the line supplies it. This pass
                                ' does not fill it from the vendor's ListID, so a line with an
                                ' empty PARENT_IDKEY is stored without that column.
                                If Not objLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objLine.PARENT_IDKEY))
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 marks a missing sequence number, and the column
                                ' is then left out. Any other value is bound as its text form.
                                If objLine.SeqNum <> -1 Then
                                    ' SeqNum.ToString turns the number into text, so the parameter
                                    ' goes to the database as character data and the database
                                    ' converts it to the column's type.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objLine.SeqNum.ToString))
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' For a line with ContactName, ContactValue and SeqNum set but no
                                ' PARENT_IDKEY, this builds "INSERT INTO additionalcontactret (
                                ' ContactName,ContactValue,SeqNum ) VALUES (
                                ' :ContactName,:ContactValue,:SeqNum )".
                                sSql = sSql & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With
                            ' Each child row is a separate statement and a separate round trip to
                            ' the database.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                        ' This closing event is raised only when every line of this vendor was
                        ' written. If a line throws, the Catch runs instead and no empty-name
                        ' event follows for this vendor. The next vendor's block raises the table
                        ' name again.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' After an insert failure, sSql holds the statement of the failed line.
                        ' sSql is not reset at the start of a child block, so a failure in the
                        ' delete before the first insert logs the last statement built earlier,
                        ' from another vendor or from the main loop.
                        commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objVendor.ListID & ". " & sSql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try

                Else
                    ' For a vendor with no additional contacts, this still removes any such rows
                    ' stored for its ListID. It sits outside the Try and behind no cancel check,
                    ' so any exception it raises is not caught in this method and ends the whole
                    ' call.
                    DeleteChildRecordFromDB("additionalcontactret", objVendor.ListID)
                End If
            Next

            ' The contacts pass starts only after the additional contacts pass has finished for
            ' every vendor. Vendor-level additionalcontactret rows are therefore already rewritten
            ' before the nested ones below are deleted and written.
            For Each objVendor In _vendorList
                ' Unlike the first pass, this block writes two tables per vendor: the contacts
                ' themselves and, under each contact, its additional contacts.
                If objVendor.contactsRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' A cancel seen here leaves the additional contacts pass complete and
                            ' skips the contacts, notes and prefill account passes.
                            Exit Sub
                        End If
                        'Delete existing child data before adding new
                        DeleteChildRecordFromDB("contactsret", objVendor.ListID)
                        ' The nested additional contacts written later in this block raise no
                        ' table event of their own. Listeners see ContactsRet as the current table
                        ' until this vendor's block ends.
                        RaiseEvent ChildTableEvent("ContactsRet")
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        Dim sId As Long = 0
                        For Each objLine In objVendor.contactsRetList
                            sId += 1
                            ' The same progress rule applies here: sId counts within one vendor,
                            ' while the total is the sum for this list across all vendors.
                            RaiseEvent ChildRecordEvent(sId, contactsRetCount)
                            sqlColumns = ""
                            sqlValues = ""
                            ' A contact's row is inserted before its nested rows, so each
                            ' contactsret row exists by the time the additionalcontactret rows
                            ' under its ListID are written.
                            sSql = "INSERT INTO contactsret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ListID is the only column appended without a leading comma. The
                                ' statement is well formed only when the contact has a ListID.
                                If Not objLine.ListID = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", objLine.ListID))
                                    sqlColumns = sqlColumns & "ListID"
                                    sqlValues = sqlValues & ":ListID"
                                End If
                                If Not objLine.TimeCreated = "" Then
                                    ' Contact timestamps are parsed with the current culture, like
                                    ' the vendor's. A parse failure ends this vendor's whole
                                    ' contacts block.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(objLine.TimeCreated)))
                                    sqlColumns = sqlColumns & ",TimeCreated"
                                    sqlValues = sqlValues & ",:TimeCreated"
                                End If
                                If Not objLine.TimeModified = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(objLine.TimeModified)))
                                    sqlColumns = sqlColumns & ",TimeModified"
                                    sqlValues = sqlValues & ",:TimeModified"
                                End If
                                If Not objLine.EditSequence = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", objLine.EditSequence))
                                    sqlColumns = sqlColumns & ",EditSequence"
                                    sqlValues = sqlValues & ",:EditSequence"
                                End If
                                If Not objLine.Contact = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", objLine.Contact))
                                    sqlColumns = sqlColumns & ",Contact"
                                    sqlValues = sqlValues & ",:Contact"
                                End If
                                If Not objLine.Salutation = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", objLine.Salutation))
                                    sqlColumns = sqlColumns & ",Salutation"
                                    sqlValues = sqlValues & ",:Salutation"
                                End If
                                If Not objLine.FirstName = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", objLine.FirstName))
                                    sqlColumns = sqlColumns & ",FirstName"
                                    sqlValues = sqlValues & ",:FirstName"
                                End If
                                If Not objLine.MiddleName = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", objLine.MiddleName))
                                    sqlColumns = sqlColumns & ",MiddleName"
                                    sqlValues = sqlValues & ",:MiddleName"
                                End If
                                If Not objLine.LastName = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", objLine.LastName))
                                    sqlColumns = sqlColumns & ",LastName"
                                    sqlValues = sqlValues & ",:LastName"
                                End If
                                If Not objLine.JobTitle = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("JobTitle", objLine.JobTitle))
                                    sqlColumns = sqlColumns & ",JobTitle"
                                    sqlValues = sqlValues & ",:JobTitle"
                                End If
                                If Not objLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objLine.PARENT_IDKEY))
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' The same -1 rule for SeqNum applies here as for additional
                                ' contacts.
                                If objLine.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objLine.SeqNum.ToString))
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' For a contact with ListID, FirstName and LastName set and SeqNum
                                ' -1, this builds "INSERT INTO contactsret (
                                ' ListID,FirstName,LastName ) VALUES (
                                ' :ListID,:FirstName,:LastName )".
                                sSql = sSql & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With
                            ' A failure here or in the nested inserts ends this vendor's contacts
                            ' block. Contacts later in its list are not written, and the vendor's
                            ' earlier delete is not undone.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                            'Delete existing child data before adding new
                            DeleteChildRecordFromDB("additionalcontactret", objLine.ListID)
                            ' The delete just above runs for every contact, including one with no
                            ' additional contacts of its own, so such a contact's stored rows are
                            ' cleared and not replaced. It is keyed on the contact's ListID, not
                            ' the vendor's. These rows go to the same additionalcontactret table
                            ' as the vendor-level rows written in the first pass. Nested rows
                            ' raise no progress event.
                            For Each objsubLine In objLine.additionalContactList
                                ' The nested inserts reuse sSql, sqlColumns, sqlValues and
                                ' commandOracle, overwriting the contact's own statement. A
                                ' failure in a nested row therefore logs the nested statement, and
                                ' the Catch disposes the nested command.
                                sqlColumns = ""
                                sqlValues = ""
                                sSql = "INSERT INTO additionalcontactret ( "
                                commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' ContactName again leads the column list without a comma, so
                                    ' nested rows also need it to be non-empty.
                                    If Not objsubLine.ContactName = "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ContactName", objsubLine.ContactName))
                                        sqlColumns = sqlColumns & "ContactName"
                                        sqlValues = sqlValues & ":ContactName"
                                    End If
                                    If Not objsubLine.ContactValue = "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ContactValue", objsubLine.ContactValue))
                                        sqlColumns = sqlColumns & ",ContactValue"
                                        sqlValues = sqlValues & ",:ContactValue"
                                    End If

                                    If Not objsubLine.PARENT_IDKEY = "" Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objsubLine.PARENT_IDKEY))
                                        sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                        sqlValues = sqlValues & ",:PARENT_IDKEY"
                                    End If
                                    ' ContactValue, PARENT_IDKEY and SeqNum here come from the
                                    ' nested line, not from the contact that holds it. The same -1
                                    ' rule decides whether SeqNum is listed.
                                    If objsubLine.SeqNum <> -1 Then
                                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objsubLine.SeqNum.ToString))
                                        sqlColumns = sqlColumns & ",SeqNum"
                                        sqlValues = sqlValues & ",:SeqNum"
                                    End If
                                    ' For a nested line with only ContactName and SeqNum set, this
                                    ' builds "INSERT INTO additionalcontactret (
                                    ' ContactName,SeqNum ) VALUES ( :ContactName,:SeqNum )".
                                    sSql = sSql & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSql
                                End With
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()

                            Next

                        Next
                        ' As in the first pass, this event is raised once per vendor after all its
                        ' contacts and their nested rows are written. It is skipped when any of
                        ' them throws.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objVendor.ListID & ". " & sSql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try

                Else
                    ' This delete for a vendor with no contacts runs outside the Try. It removes
                    ' the vendor's contactsret rows, but no delete is issued here for additional
                    ' contacts stored under those contacts' ListIDs, since no contact is visited
                    ' to supply them.
                    DeleteChildRecordFromDB("contactsret", objVendor.ListID)
                End If

            Next

            ' The notes pass follows the contacts pass and repeats its pattern for each vendor: a
            ' cancel check, a delete for the vendor, then one insert per note.
            For Each objVendor In _vendorList
                If objVendor.AdditionalNotesRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        ' A cancel seen here leaves the additional contacts and contacts passes
                        ' complete for every vendor and skips the notes and prefill account
                        ' passes.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete existing child data before adding new
                        DeleteChildRecordFromDB("additionalnotesret", objVendor.ListID)
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        Dim sId As Long = 0
                        For Each objLine In objVendor.AdditionalNotesRetList
                            sId += 1
                            ' A vendor whose main row threw before its counts were added still has
                            ' its notes written here, but they are not in the total. For example,
                            ' a single vendor with 4 notes whose main row failed leaves
                            ' additionalNotesRetCount at 0 while the events count 1 to 4.
                            RaiseEvent ChildRecordEvent(sId, additionalNotesRetCount)
                            sqlColumns = ""
                            sqlValues = ""
                            sSql = "INSERT INTO additionalnotesret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                ' NoteID is the only column appended without a leading comma. The
                                ' statement is well formed only when NoteID is non-empty.
                                If Not objLine.NoteID = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("NoteID", objLine.NoteID))
                                    sqlColumns = sqlColumns & "NoteID"
                                    sqlValues = sqlValues & ":NoteID"
                                End If
                                If Not objLine.DateNote = "" Then
                                    ' DateNote is parsed with the current culture. Text that does
                                    ' not parse ends this vendor's notes block after its delete
                                    ' has already run.
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("DateNote", Convert.ToDateTime(objLine.DateNote)))
                                    sqlColumns = sqlColumns & ",DateNote"
                                    sqlValues = sqlValues & ",:DateNote"
                                End If
                                If Not objLine.Notes = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", objLine.Notes))
                                    sqlColumns = sqlColumns & ",Notes"
                                    sqlValues = sqlValues & ",:Notes"
                                End If


                                If Not objLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objLine.PARENT_IDKEY))
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' The same -1 rule for SeqNum applies to notes.
                                If objLine.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objLine.SeqNum.ToString))
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' For a note with NoteID, DateNote and Notes set and SeqNum -1,
                                ' this builds "INSERT INTO additionalnotesret (
                                ' NoteID,DateNote,Notes ) VALUES ( :NoteID,:DateNote,:Notes )".
                                sSql = sSql & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objVendor.ListID & ". " & sSql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try

                Else
                    ' For a vendor without notes, this clears its stored notes. Like the other
                    ' Else deletes, it is outside the Try and reached without a cancel check.
                    DeleteChildRecordFromDB("additionalnotesret", objVendor.ListID)
                End If
            Next

            ' Unlike the three passes before it, this pass has no Else branch. A vendor with an
            ' empty prefillAccountRetList keeps whatever prefillaccountret rows are stored for it,
            ' while the other three child tables are cleared for such a vendor.
            For Each objVendor In _vendorList
                If objVendor.prefillAccountRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' A cancel seen in this last pass still leaves the three earlier child
                            ' passes complete for every vendor.
                            Exit Sub
                        End If
                        'Delete existing child data before adding new
                        DeleteChildRecordFromDB("prefillaccountret", objVendor.ListID)
                        RaiseEvent ChildTableEvent("PrefillAccountRef")
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        Dim sId As Long = 0
                        For Each objLine In objVendor.prefillAccountRetList
                            sId += 1
                            RaiseEvent ChildRecordEvent(sId, prefillAccountRetCount)
                            sqlColumns = ""
                            sqlValues = ""
                            sSql = "INSERT INTO prefillaccountret ( "
                            commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ListID is the only column appended without a leading comma.
                                ' Prefill account rows need a non-empty ListID for the statement
                                ' to be well formed.
                                If Not objLine.ListID = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", objLine.ListID))
                                    sqlColumns = sqlColumns & "ListID"
                                    sqlValues = sqlValues & ":ListID"
                                End If
                                If Not objLine.FullName = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FullName", objLine.FullName))
                                    sqlColumns = sqlColumns & ",FullName"
                                    sqlValues = sqlValues & ",:FullName"
                                End If


                                If Not objLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("PARENT_IDKEY", objLine.PARENT_IDKEY))
                                    sqlColumns = sqlColumns & ",PARENT_IDKEY"
                                    sqlValues = sqlValues & ",:PARENT_IDKEY"
                                End If
                                ' The same -1 rule for SeqNum applies to prefill accounts.
                                If objLine.SeqNum <> -1 Then
                                    .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("SeqNum", objLine.SeqNum.ToString))
                                    sqlColumns = sqlColumns & ",SeqNum"
                                    sqlValues = sqlValues & ",:SeqNum"
                                End If
                                ' For a prefill line with ListID and FullName set, no PARENT_IDKEY
                                ' and SeqNum -1, this builds "INSERT INTO prefillaccountret (
                                ' ListID,FullName ) VALUES ( :ListID,:FullName )".
                                sSql = sSql & sqlColumns & " ) VALUES ( " & sqlValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSql
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                        Next
                        ' Once every vendor has been through this pass, the method returns without
                        ' a closing status or record event. The last event of a completed call
                        ' comes from whichever vendor block last raised one.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & objVendor.ListID & ". " & sSql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try

                End If
            Next
        End If

    End Sub

#End Region

End Class
