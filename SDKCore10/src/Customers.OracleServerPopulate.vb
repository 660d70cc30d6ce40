Option Strict Off
Option Explicit On

#Region "Imports"
Imports Oracle.ManagedDataAccess.Client
#End Region

Partial Public Class Customers

#Region "Oracle Database Operations"

    ''' <summary>
    ''' Writes each customer in the list to the customer table, updating the row when its ListID is
    ''' already there and inserting it otherwise. When gSupportSubTablesPopulate is set, it then
    ''' replaces the child rows in separate passes over the whole list: ship-to addresses,
    ''' additional contacts, contacts with their own additional contacts, and notes. Every customer
    ''' and every child set runs in its own Try, so one failure is logged and the loop moves on to
    ''' the next one. Nothing runs inside a transaction here, so rows already written stay written
    ''' when a later step fails or the user cancels.
    ''' </summary>
    Private Sub OracleServerPopulate(ByVal _customerList As List(Of Customer))

        ' strSQL is shared by every branch and pass, so the error handlers log whichever statement
        ' text was built last.
        Dim strSQL As String = ""
        ' strSQLCheck holds only the COUNT lookup text and is never written to the log. If
        ' ExecuteScalar throws, the Catch prints strSQL instead. At that moment strSQL still holds
        ' the last statement built for the previous customer, or the initial empty text when the
        ' very first lookup fails. A log entry for a failed lookup therefore shows unrelated SQL
        ' next to the correct ListID.
        Dim strSQLCheck As String = ""
        ' strFieldList collects the column names of one INSERT, separated by commas, for example
        ' "ListID,TimeCreated,Name". The customer insert and every child-table insert in the
        ' passes below reuse the same variable. Each of them resets it to empty before appending,
        ' and skipping a reset would carry another row's columns into the next statement.
        Dim strFieldList As String = ""
        ' strValueList grows in step with strFieldList and holds the matching bind markers, so for
        ' the columns above it reads ":ListID,:TimeCreated,:Name". Entry n of this list, entry n
        ' of strFieldList and parameter n of the command always describe the same column, so every
        ' block appends to all three or to none of them.
        Dim strValueList As String = ""
        ' Declared as Object because ExecuteScalar returns Object. Under Option Strict Off, the
        ' "recCount > 0" test below is a late-bound numeric comparison on whatever type the
        ' provider returns for COUNT(*). It starts at 0, so the first customer takes the insert
        ' branch when the lookup does not run.
        Dim recCount As Object = 0

        ' These four totals count child rows across all customers. They are added only after a
        ' customer's own row has been written, and they serve as the denominator in the
        ' ChildRecordEvent progress reports.
        Dim shipToAddressCount As Long = 0
        Dim additionalContactCount As Long = 0
        ' contactsRetCount covers only the contact rows themselves. The additional contacts nested
        ' under each contact are written in the contacts pass, but they are not added to this
        ' total or to additionalContactCount. They therefore never appear in any ChildRecordEvent
        ' denominator.
        Dim contactsRetCount As Long = 0
        ' additionalNotesCount sums the sizes of additionalNotesRetList only. The customer's
        ' single Notes column belongs to the customer row and is not counted here.
        Dim additionalNotesCount As Long = 0

        ' Customers are handled strictly in list order, and the counters gRowsAdded and
        ' gRowsUpdated advance only after a statement has executed without throwing.
        For Each recCustomer As Customer In _customerList
            ' The Try covers the COUNT lookup, building and executing the update or insert, the
            ' RecordEvent and the four additions to the child totals. An exception anywhere in
            ' that span skips everything after it for this customer, including those additions,
            ' and control resumes at the next customer in the list.
            Try
                ' StatusEvent is raised before the cancel check. Even the customer on which a
                ' cancel is noticed therefore produces one status message just before CancelEvent.
                RaiseEvent StatusEvent("Sending to database: Customer")

                ' Cancellation is checked once per customer, before any SQL runs for it. Exit Sub
                ' skips the rest of the customers and every child-table pass, while rows written
                ' so far remain in the database.
                If gCancel = True Then
                    ' CancelEvent is raised once and then the method returns. There is no Finally
                    ' block, so neither RecordEvent nor ChildTableEvent("") is raised on the way
                    ' out, and none of the child-table passes run for any customer.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The COUNT lookup runs only when one of these three settings holds. Otherwise no
                ' query is made for this customer before the update-or-insert decision.
                If gSupportUserDataField = True Or gAppendData = "" Or gTableHasRecords = True Then
                    ' Check if record with ListID already exists
                    strSQLCheck = "SELECT COUNT(*) FROM customer WHERE ListID = :ListID"
                    ' ListID is bound as a parameter rather than concatenated, so its text is
                    ' never spliced into the SQL. ODP.NET accepts the parameter name without the
                    ' leading colon used in the statement.
                    commandOracle = New OracleCommand(strSQLCheck, oConnOracle)
                    ' Only one parameter is bound, so positional and named binding give the same
                    ' result here. The command is tied to oConnOracle, which this method never
                    ' opens or closes, so the connection has to be open before the method is
                    ' called.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", recCustomer.ListID))
                    ' ExecuteScalar returns the first column of the first row, which for COUNT(*)
                    ' is the count itself. An aggregate without GROUP BY always yields exactly one
                    ' row, so a ListID with no match gives 0 and leads to the insert branch. The
                    ' value stays in recCount until the next lookup overwrites it.
                    recCount = commandOracle.ExecuteScalar()
                End If

                ' The branch depends only on the number returned by the lookup. Any count above
                ' zero, including duplicates of the same ListID, takes the update path.
                If recCount > 0 Then
                    ' Record with ListID already exists, update it

                    strSQL = "UPDATE customer Set "

                    ' Each column below is written only when its property is non-empty. An empty
                    ' value in the incoming record therefore leaves the stored column as it is and
                    ' never clears it.
                    commandOracle = New OracleCommand
                    ' By default an OracleCommand binds parameters by position, not by name. Each
                    ' block below adds its parameter and its placeholder together, so the order of
                    ' Parameters matches the order of the ":name" markers in the text. Adding a
                    ' column means keeping that pairing.
                    With commandOracle
                        ' paramName exists only inside this With block and carries the current
                        ' column's name. The parameter name and the ":name" marker in the SQL text
                        ' are both built from this one string, so they cannot differ in spelling.
                        Dim paramName As String = ""

                        ' TimeCreated is the only column written here without a leading comma, so
                        ' it has to stay first in the SET list. Every later block prepends its own
                        ' comma.
                        paramName = "TimeCreated"
                        ' The guard compares against the empty string only. A TimeCreated made
                        ' only of spaces passes it and then fails Convert.ToDateTime with a
                        ' FormatException. That abandons this customer's update before anything is
                        ' sent to the database.
                        If recCustomer.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A string it
                            ' cannot read throws a FormatException, which sends this customer to
                            ' the Catch below with nothing written.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.TimeCreated)))
                            ' With a value present, the text becomes "UPDATE customer Set
                            ' TimeCreated=:TimeCreated" and the DateTime parameter sits at
                            ' position one, matching the first marker.
                            strSQL &= paramName & "=:" & paramName
                        End If

                        ' TimeModified is written only when non-empty. An update with an empty
                        ' TimeModified therefore keeps the stored modification time, even when
                        ' other columns change in the same statement.
                        paramName = "TimeModified"
                        ' Example: with both times set, the text so far is "UPDATE customer Set
                        ' TimeCreated=:TimeCreated,TimeModified=:TimeModified", and Parameters
                        ' holds the two DateTime values in that same order.
                        If recCustomer.TimeModified <> "" Then
                            ' Same conversion as TimeCreated. A value that fails to parse abandons
                            ' the whole customer update, not just this column.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.TimeModified)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "EditSequence"
                        If recCustomer.EditSequence <> "" Then
                            ' EditSequence and the other text fields are passed as strings
                            ' unchanged, and the provider infers the Oracle type from the .NET
                            ' String value.
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.EditSequence))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' Name and FullName are independent columns. A record with FullName set
                        ' and Name empty updates only FullName and keeps the stored Name, because
                        ' nothing here derives one from the other.
                        paramName = "Name"
                        If recCustomer.Name <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Name))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "FullName"
                        If recCustomer.FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "IsActive"
                        ' IsActive is compared and bound as text. Whatever string the record holds
                        ' is passed as a String parameter, with no conversion to a boolean on this
                        ' side.
                        If recCustomer.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.IsActive))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' The reference columns come in ListID and FullName pairs, and each half
                        ' is tested on its own. A record with ClassRef_ListID set but
                        ' ClassRef_FullName empty changes only the ListID column and leaves the
                        ' stored FullName as it was.
                        paramName = "ClassRef_ListID"
                        If recCustomer.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ClassRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ClassRef_FullName"
                        If recCustomer.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ClassRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' ParentRef_ListID is written exactly as given. Nothing here checks that
                        ' the parent customer already has a row or that it comes earlier in the
                        ' list, so a customer may be written before the one it refers to.
                        paramName = "ParentRef_ListID"
                        If recCustomer.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ParentRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ParentRef_FullName"
                        If recCustomer.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ParentRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Sublevel"
                        ' Sublevel is bound as the raw string. Any conversion to the column's type
                        ' happens on the database side.
                        If recCustomer.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Sublevel))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' CompanyName is independent of the personal name columns that follow. A
                        ' record carrying both a company name and personal names writes all of
                        ' them side by side.
                        paramName = "CompanyName"
                        If recCustomer.CompanyName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CompanyName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' Salutation, FirstName, MiddleName, LastName and Suffix each map to their
                        ' own column and are never combined here. PrintAs is likewise stored
                        ' exactly as received, and each one follows the skip-when-empty rule
                        ' independently.
                        paramName = "Salutation"
                        If recCustomer.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Salutation))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "FirstName"
                        If recCustomer.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.FirstName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "MiddleName"
                        If recCustomer.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.MiddleName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "LastName"
                        If recCustomer.LastName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.LastName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Suffix"
                        If recCustomer.Suffix <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Suffix))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "PrintAs"
                        If recCustomer.PrintAs <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PrintAs))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' The bill address columns are independent of each other. For example, a
                        ' record whose only non-empty bill field is BillAddress_City changes just
                        ' that column. The five address lines, state, postal code, country and
                        ' note keep whatever the table already held.
                        paramName = "BillAddress_Addr1"
                        If recCustomer.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr1))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_Addr2"
                        If recCustomer.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr2))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_Addr3"
                        If recCustomer.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr3))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_Addr4"
                        If recCustomer.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr4))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_Addr5"
                        If recCustomer.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr5))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_City"
                        If recCustomer.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_City))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_State"
                        If recCustomer.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_State))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_PostalCode"
                        If recCustomer.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_PostalCode))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' Country and Note are tested like the address lines. A bill note supplied
                        ' without any address line changes only the note column.
                        paramName = "BillAddress_Country"
                        If recCustomer.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Country))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "BillAddress_Note"
                        If recCustomer.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Note))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' These ship address columns belong to the customer row itself. The
                        ' separate ship-to address list is written to shiptoaddressret in the
                        ' first child pass, and updating these columns does not touch that table.
                        paramName = "ShipAddress_Addr1"
                        If recCustomer.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr1))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_Addr2"
                        If recCustomer.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr2))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_Addr3"
                        If recCustomer.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr3))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_Addr4"
                        If recCustomer.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr4))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_Addr5"
                        If recCustomer.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr5))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_City"
                        If recCustomer.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_City))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_State"
                        If recCustomer.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_State))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_PostalCode"
                        If recCustomer.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_PostalCode))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_Country"
                        If recCustomer.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Country))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ShipAddress_Note"
                        If recCustomer.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Note))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' Phone, Mobile, Pager, AltPhone and Fax are bound as the raw strings.
                        ' There is no format check or normalisation, so the same number written
                        ' two different ways is stored as two different texts.
                        paramName = "Phone"
                        If recCustomer.Phone <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Phone))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Mobile"
                        If recCustomer.Mobile <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Mobile))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Pager"
                        If recCustomer.Pager <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Pager))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "AltPhone"
                        If recCustomer.AltPhone <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.AltPhone))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Fax"
                        If recCustomer.Fax <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Fax))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Email"
                        If recCustomer.Email <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Email))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' Contact and AltContact are plain text columns on the customer row. The
                        ' structured contacts list is written to contactsret in the third child
                        ' pass, apart from these two values.
                        paramName = "Contact"
                        If recCustomer.Contact <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Contact))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "AltContact"
                        If recCustomer.AltContact <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.AltContact))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' From CustomerTypeRef through SalesRepRef the pair rule applies. Each
                        ' ListID and FullName is set or kept on its own, depending only on whether
                        ' that half is non-empty.
                        paramName = "CustomerTypeRef_ListID"
                        If recCustomer.CustomerTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomerTypeRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomerTypeRef_FullName"
                        If recCustomer.CustomerTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomerTypeRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "TermsRef_ListID"
                        If recCustomer.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.TermsRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "TermsRef_FullName"
                        If recCustomer.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.TermsRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "SalesRepRef_ListID"
                        If recCustomer.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesRepRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "SalesRepRef_FullName"
                        If recCustomer.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesRepRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' An empty Balance keeps the stored amount rather than resetting it to
                        ' zero, and only a non-empty string such as "0" writes a zero. A string of
                        ' spaces passes the guard and then fails Convert.ToDecimal, which abandons
                        ' the whole update for this customer.
                        paramName = "Balance"
                        If recCustomer.Balance <> "" Then
                            ' Balance is parsed with the invariant culture, so "1234.50" reads as
                            ' 1234.5 whatever the current culture's decimal mark is.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDecimal(recCustomer.Balance, Globalization.CultureInfo.InvariantCulture)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "OpenBalanceDate"
                        If recCustomer.OpenBalanceDate <> "" Then
                            ' Like the other date fields, an unparseable OpenBalanceDate throws
                            ' and skips the whole customer row.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.OpenBalanceDate)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "TotalBalance"
                        If recCustomer.TotalBalance <> "" Then
                            ' Parsed like Balance, with the same culture rules for the decimal
                            ' separator.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDecimal(recCustomer.TotalBalance, Globalization.CultureInfo.InvariantCulture)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' SalesTaxCodeRef and ItemSalesTaxRef are two separate reference pairs,
                        ' written independently. Setting the tax code does not clear or change the
                        ' stored tax item, and the reverse holds too.
                        paramName = "SalesTaxCodeRef_ListID"
                        If recCustomer.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesTaxCodeRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "SalesTaxCodeRef_FullName"
                        If recCustomer.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesTaxCodeRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ItemSalesTaxRef_ListID"
                        If recCustomer.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ItemSalesTaxRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ItemSalesTaxRef_FullName"
                        If recCustomer.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ItemSalesTaxRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "SalesTaxCountry"
                        If recCustomer.SalesTaxCountry <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesTaxCountry))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ResaleNumber"
                        If recCustomer.ResaleNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ResaleNumber))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' AccountNumber is bound as text, so a value such as "0012" keeps its
                        ' leading zeros. No numeric conversion happens on this side.
                        paramName = "AccountNumber"
                        If recCustomer.AccountNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.AccountNumber))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CreditLimit"
                        If recCustomer.CreditLimit <> "" Then
                            ' Parsed like Balance. An empty CreditLimit is left out of the SET
                            ' list, so the stored limit is kept.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDecimal(recCustomer.CreditLimit, Globalization.CultureInfo.InvariantCulture)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "PFDPaymentMethodRef_ListID"
                        If recCustomer.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PFDPaymentMethodRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "PFDPaymentMethodRef_FullName"
                        If recCustomer.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PFDPaymentMethodRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' CreditCardNumber is bound as the string received, with no masking or
                        ' formatting applied here. An empty value keeps the stored number, like
                        ' every other optional column in this branch.
                        paramName = "CreditCardNumber"
                        If recCustomer.CreditCardNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CreditCardNumber))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' ExpirationMonth and ExpirationYear are passed as the strings received. A
                        ' month of "7" is bound as "7", neither padded nor converted to a number
                        ' here.
                        paramName = "ExpirationMonth"
                        If recCustomer.ExpirationMonth <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ExpirationMonth))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "ExpirationYear"
                        If recCustomer.ExpirationYear <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ExpirationYear))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "NameOnCard"
                        If recCustomer.NameOnCard <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.NameOnCard))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CreditCardAddress"
                        If recCustomer.CreditCardAddress <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CreditCardAddress))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CreditCardPostalCode"
                        If recCustomer.CreditCardPostalCode <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CreditCardPostalCode))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobStatus"
                        If recCustomer.JobStatus <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobStatus))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobStartDate"
                        If recCustomer.JobStartDate <> "" Then
                            ' The three job dates are converted independently. Any one of them
                            ' failing to parse abandons the update for this customer.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.JobStartDate)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' The job dates are parsed one by one and are never compared with each
                        ' other, so an end date earlier than the start date is written as given.
                        paramName = "JobProjectedEndDate"
                        If recCustomer.JobProjectedEndDate <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.JobProjectedEndDate)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobEndDate"
                        If recCustomer.JobEndDate <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.JobEndDate)))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobDesc"
                        If recCustomer.JobDesc <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobDesc))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobTypeRef_ListID"
                        If recCustomer.JobTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobTypeRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobTypeRef_FullName"
                        If recCustomer.JobTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobTypeRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' Notes here is the single column on the customer row. The separate notes
                        ' list is written to its own table in the last child pass.
                        paramName = "Notes"
                        If recCustomer.Notes <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Notes))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "PriceLevelRef_ListID"
                        If recCustomer.PriceLevelRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PriceLevelRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "PriceLevelRef_FullName"
                        If recCustomer.PriceLevelRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PriceLevelRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' ExternalGUID is bound as a plain string and never parsed as a Guid. Any
                        ' text, in any letter case or brace style, is stored as received.
                        paramName = "ExternalGUID"
                        If recCustomer.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ExternalGUID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "TaxRegistrationNumber"
                        If recCustomer.TaxRegistrationNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.TaxRegistrationNumber))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' CurrencyRef_ListID and CurrencyRef_FullName are written independently.
                        ' The balance and credit limit columns above are stored as plain decimals,
                        ' with no currency conversion in this code.
                        paramName = "CurrencyRef_ListID"
                        If recCustomer.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CurrencyRef_ListID))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CurrencyRef_FullName"
                        If recCustomer.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CurrencyRef_FullName))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' DeliveryMethod and PreferredDeliveryMethod are separate columns, each
                        ' tested and written on its own, so setting one never changes the other.
                        paramName = "DeliveryMethod"
                        If recCustomer.DeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.DeliveryMethod))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "JobTitle"
                        If recCustomer.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobTitle))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "Cc"
                        If recCustomer.Cc <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Cc))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "PreferredDeliveryMethod"
                        If recCustomer.PreferredDeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PreferredDeliveryMethod))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' In the update branch the custom fields follow the same skip-when-empty
                        ' rule as every other column. This differs from the insert branch, which
                        ' always lists them.
                        paramName = "CustomField1"
                        If recCustomer.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField1))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField2"
                        If recCustomer.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField2))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField3"
                        ' Example: if CustomField3 is "X" and the other fourteen custom fields are
                        ' empty, only ",CustomField3=:CustomField3" is added to the SET list, and
                        ' the other fourteen stored values stay unchanged.
                        If recCustomer.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField3))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField4"
                        If recCustomer.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField4))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField5"
                        If recCustomer.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField5))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField6"
                        If recCustomer.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField6))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField7"
                        If recCustomer.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField7))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField8"
                        If recCustomer.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField8))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField9"
                        If recCustomer.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField9))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField10"
                        If recCustomer.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField10))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField11"
                        If recCustomer.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField11))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField12"
                        If recCustomer.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField12))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField13"
                        If recCustomer.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField13))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField14"
                        If recCustomer.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField14))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        paramName = "CustomField15"
                        If recCustomer.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField15))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' gSupportUserDataField does not affect how UserData is written here. That
                        ' setting only takes part in deciding whether the COUNT lookup runs, and
                        ' UserData follows the same skip-when-empty rule as the columns before it.
                        paramName = "UserData"
                        If recCustomer.UserData <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.UserData))
                            strSQL &= "," & paramName & "=:" & paramName
                        End If

                        ' LSData is the only column whose value is computed rather than copied
                        ' from the record. In this update branch, when TimeModified is earlier
                        ' than TimeCreated, neither test matches. LSData then stays out of the SET
                        ' list and keeps its previous stored value.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' DateTime.Parse throws when either timestamp is empty or unreadable,
                            ' so with this setting on, a customer lacking either time is never
                            ' updated. The exception reaches the Catch while strSQL holds the
                            ' partly built SET text, and that partial text is what the log shows.
                            If (DateTime.Parse(recCustomer.TimeCreated) = DateTime.Parse(recCustomer.TimeModified)) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                strSQL &= ",LSData=:LSData"
                            ElseIf (DateTime.Parse(recCustomer.TimeCreated) < DateTime.Parse(recCustomer.TimeModified)) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                strSQL &= ",LSData=:LSData"
                            End If
                        End If

                        ' Example: with TimeCreated empty and Name "Acme", the text reads "UPDATE
                        ' customer Set ,Name=:Name", and this Replace turns it into "UPDATE
                        ' customer Set Name=:Name". When TimeCreated is present, no comma follows
                        ' Set and nothing changes. The search text must stay identical to the
                        ' opening text, including the capital S in Set, or the stray comma
                        ' survives.
                        strSQL = strSQL.Replace("UPDATE customer Set ,", "UPDATE customer Set ")
                        ' The WHERE clause is appended only when ListID is non-empty, and it comes
                        ' after every SET assignment so that :ListID is the last positional
                        ' parameter.
                        If recCustomer.ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ListID", recCustomer.ListID))
                            strSQL &= " WHERE ListID=:ListID"
                        End If

                        ' The command text is assigned only after all parameters exist, because it
                        ' is built from the same blocks that added them.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' Example: with only Name and ListID non-empty, the final text is "UPDATE
                        ' customer Set Name=:Name WHERE ListID=:ListID", and Parameters holds Name
                        ' then ListID, matching the marker order.
                        .CommandText = strSQL
                    End With

                    ' ExecuteNonQuery returns the number of rows affected, but that number is not
                    ' used. gRowsUpdated counts statements executed, not rows changed.
                    commandOracle.ExecuteNonQuery()

                    gRowsUpdated += 1

                Else
                    ' Record with ListID does not exist, insert it

                    strFieldList = ""
                    ' Both lists are shared across customers and have to be cleared here, or this
                    ' INSERT would carry the previous customer's columns.
                    strValueList = ""

                    ' The statement is finished after all blocks have run. It takes the form
                    ' "INSERT INTO customer ( ListID,TimeCreated,Name ) VALUES (
                    ' :ListID,:TimeCreated,:Name )", listing only the columns whose value was
                    ' non-empty.
                    strSQL = "INSERT INTO customer ( "

                    ' A fresh command is created for the insert, so the COUNT command built for
                    ' this customer is simply replaced and none of its parameters carry over.
                    commandOracle = New OracleCommand
                    With commandOracle
                        Dim paramName As String = ""

                        ' ListID is the only column written without a leading comma, so it has to
                        ' stay first. Every later block prepends its own comma to both lists.
                        paramName = "ListID"
                        ' The ListID written here is the same recCustomer.ListID that the child
                        ' passes later give to DeleteChildRecordFromDB for this customer. The
                        ' customer row and its child deletes are therefore keyed by one value.
                        If recCustomer.ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ListID))
                            strFieldList &= "ListID"
                            strValueList &= ":" & paramName
                        End If

                        ' The column list and the value list are appended in lockstep with
                        ' Parameters. Positional binding depends on all three staying in the same
                        ' order.
                        paramName = "TimeCreated"
                        If recCustomer.TimeCreated <> "" Then
                            ' Date parsing follows the update branch: a bad value throws and this
                            ' customer is not inserted.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.TimeCreated)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "TimeModified"
                        If recCustomer.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.TimeModified)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "EditSequence"
                        If recCustomer.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.EditSequence))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Name"
                        If recCustomer.Name <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Name))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "FullName"
                        If recCustomer.FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "IsActive"
                        If recCustomer.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.IsActive))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        ' Each half of a reference pair is listed only when non-empty. A new row
                        ' can therefore be created with a ClassRef_ListID and no
                        ' ClassRef_FullName, and the missing half takes its column default.
                        paramName = "ClassRef_ListID"
                        If recCustomer.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ClassRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ClassRef_FullName"
                        If recCustomer.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ClassRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ParentRef_ListID"
                        If recCustomer.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ParentRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ParentRef_FullName"
                        If recCustomer.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ParentRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Sublevel"
                        If recCustomer.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Sublevel))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CompanyName"
                        If recCustomer.CompanyName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CompanyName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Salutation"
                        If recCustomer.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Salutation))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "FirstName"
                        If recCustomer.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.FirstName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "MiddleName"
                        If recCustomer.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.MiddleName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "LastName"
                        If recCustomer.LastName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.LastName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Suffix"
                        If recCustomer.Suffix <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Suffix))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "PrintAs"
                        If recCustomer.PrintAs <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PrintAs))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        ' In an INSERT, a column left out of the list takes its column default, or
                        ' NULL where none is defined. Every empty field in this branch has that
                        ' effect, except the custom fields, which are always listed and explicitly
                        ' bound to NULL.
                        paramName = "BillAddress_Addr1"
                        If recCustomer.BillAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr1))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_Addr2"
                        If recCustomer.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr2))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_Addr3"
                        If recCustomer.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr3))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_Addr4"
                        If recCustomer.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr4))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_Addr5"
                        If recCustomer.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Addr5))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_City"
                        If recCustomer.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_City))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_State"
                        If recCustomer.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_State))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_PostalCode"
                        If recCustomer.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_PostalCode))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_Country"
                        If recCustomer.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Country))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "BillAddress_Note"
                        If recCustomer.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.BillAddress_Note))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Addr1"
                        If recCustomer.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr1))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Addr2"
                        If recCustomer.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr2))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Addr3"
                        If recCustomer.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr3))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Addr4"
                        If recCustomer.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr4))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Addr5"
                        If recCustomer.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Addr5))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_City"
                        If recCustomer.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_City))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_State"
                        If recCustomer.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_State))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_PostalCode"
                        If recCustomer.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_PostalCode))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Country"
                        If recCustomer.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Country))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ShipAddress_Note"
                        If recCustomer.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ShipAddress_Note))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Phone"
                        If recCustomer.Phone <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Phone))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Mobile"
                        If recCustomer.Mobile <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Mobile))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Pager"
                        If recCustomer.Pager <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Pager))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "AltPhone"
                        ' This test uses > instead of <>. Under Option Compare Binary, the default
                        ' when none is stated, any non-empty string sorts after the empty string,
                        ' so it selects the same values as the <> tests around it.
                        If recCustomer.AltPhone > "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.AltPhone))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Fax"
                        If recCustomer.Fax <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Fax))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Email"
                        If recCustomer.Email <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Email))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Contact"
                        If recCustomer.Contact <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Contact))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "AltContact"
                        If recCustomer.AltContact <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.AltContact))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CustomerTypeRef_ListID"
                        If recCustomer.CustomerTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomerTypeRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CustomerTypeRef_FullName"
                        If recCustomer.CustomerTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomerTypeRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "TermsRef_ListID"
                        If recCustomer.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.TermsRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "TermsRef_FullName"
                        If recCustomer.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.TermsRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "SalesRepRef_ListID"
                        If recCustomer.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesRepRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "SalesRepRef_FullName"
                        If recCustomer.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesRepRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Balance"
                        If recCustomer.Balance <> "" Then
                            ' Decimal parsing uses the invariant culture, as in the update
                            ' branch.
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDecimal(recCustomer.Balance, Globalization.CultureInfo.InvariantCulture)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        ' OpenBalanceDate is converted while the statement is still being built. A
                        ' value Convert.ToDateTime cannot read stops the build there, so nothing
                        ' has been sent for this customer when the Catch runs.
                        paramName = "OpenBalanceDate"
                        If recCustomer.OpenBalanceDate <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.OpenBalanceDate)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "TotalBalance"
                        If recCustomer.TotalBalance <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDecimal(recCustomer.TotalBalance, Globalization.CultureInfo.InvariantCulture)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "SalesTaxCodeRef_ListID"
                        If recCustomer.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesTaxCodeRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "SalesTaxCodeRef_FullName"
                        If recCustomer.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesTaxCodeRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ItemSalesTaxRef_ListID"
                        If recCustomer.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ItemSalesTaxRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ItemSalesTaxRef_FullName"
                        If recCustomer.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ItemSalesTaxRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "SalesTaxCountry"
                        If recCustomer.SalesTaxCountry <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.SalesTaxCountry))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ResaleNumber"
                        If recCustomer.ResaleNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ResaleNumber))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "AccountNumber"
                        If recCustomer.AccountNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.AccountNumber))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CreditLimit"
                        ' A CreditLimit made only of spaces passes the guard and then fails
                        ' Convert.ToDecimal with a FormatException. This customer is then not
                        ' inserted, and gRowsAdded stays unchanged.
                        If recCustomer.CreditLimit <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDecimal(recCustomer.CreditLimit, Globalization.CultureInfo.InvariantCulture)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "PFDPaymentMethodRef_ListID"
                        If recCustomer.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PFDPaymentMethodRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "PFDPaymentMethodRef_FullName"
                        If recCustomer.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PFDPaymentMethodRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CreditCardNumber"
                        If recCustomer.CreditCardNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CreditCardNumber))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ExpirationMonth"
                        If recCustomer.ExpirationMonth <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ExpirationMonth))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ExpirationYear"
                        If recCustomer.ExpirationYear <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ExpirationYear))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "NameOnCard"
                        If recCustomer.NameOnCard <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.NameOnCard))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CreditCardAddress"
                        If recCustomer.CreditCardAddress <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CreditCardAddress))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CreditCardPostalCode"
                        If recCustomer.CreditCardPostalCode <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CreditCardPostalCode))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobStatus"
                        If recCustomer.JobStatus <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobStatus))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        ' JobStartDate, JobProjectedEndDate and JobEndDate are converted one after
                        ' another during the build. The first that fails stops it, so a partly
                        ' built customer row is never inserted.
                        paramName = "JobStartDate"
                        If recCustomer.JobStartDate <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.JobStartDate)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobProjectedEndDate"
                        If recCustomer.JobProjectedEndDate <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.JobProjectedEndDate)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobEndDate"
                        If recCustomer.JobEndDate <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recCustomer.JobEndDate)))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobDesc"
                        If recCustomer.JobDesc <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobDesc))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobTypeRef_ListID"
                        If recCustomer.JobTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobTypeRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobTypeRef_FullName"
                        If recCustomer.JobTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobTypeRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Notes"
                        If recCustomer.Notes <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Notes))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "PriceLevelRef_ListID"
                        If recCustomer.PriceLevelRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PriceLevelRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "PriceLevelRef_FullName"
                        If recCustomer.PriceLevelRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PriceLevelRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "ExternalGUID"
                        If recCustomer.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.ExternalGUID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "TaxRegistrationNumber"
                        If recCustomer.TaxRegistrationNumber <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.TaxRegistrationNumber))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CurrencyRef_ListID"
                        If recCustomer.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CurrencyRef_ListID))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "CurrencyRef_FullName"
                        If recCustomer.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CurrencyRef_FullName))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "DeliveryMethod"
                        If recCustomer.DeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.DeliveryMethod))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "JobTitle"
                        If recCustomer.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.JobTitle))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "Cc"
                        If recCustomer.Cc <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.Cc))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        paramName = "PreferredDeliveryMethod"
                        If recCustomer.PreferredDeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.PreferredDeliveryMethod))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        ' The custom fields are the only columns always present in the insert. An
                        ' empty value binds Convert.DBNull, so the column is stored as an explicit
                        ' NULL and any column default is not applied.
                        paramName = "CustomField1"
                        If recCustomer.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField1))
                        Else
                            ' Convert.DBNull is DBNull.Value. The parameter is still added, so the
                            ' ":CustomField1" marker in the VALUES list has a value at its
                            ' position and positional binding stays aligned.
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        ' These two lines sit outside the If because the column is listed whether
                        ' or not a value was supplied.
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField2"
                        If recCustomer.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField2))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField3"
                        If recCustomer.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField3))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField4"
                        If recCustomer.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField4))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField5"
                        If recCustomer.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField5))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField6"
                        If recCustomer.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField6))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField7"
                        If recCustomer.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField7))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField8"
                        If recCustomer.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField8))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField9"
                        If recCustomer.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField9))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField10"
                        If recCustomer.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField10))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField11"
                        If recCustomer.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField11))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField12"
                        If recCustomer.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField12))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField13"
                        If recCustomer.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField13))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        paramName = "CustomField14"
                        If recCustomer.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField14))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        ' After CustomField15, the column list has gained exactly fifteen entries.
                        ' An insert where only ListID is set therefore still lists sixteen
                        ' columns: ListID followed by CustomField1 to CustomField15.
                        paramName = "CustomField15"
                        If recCustomer.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.CustomField15))
                        Else
                            .Parameters.Add(New OracleParameter(paramName, Convert.DBNull))
                        End If
                        strFieldList &= "," & paramName
                        strValueList &= ",:" & paramName

                        ' UserData goes back to the skip-when-empty rule, so an empty value lets
                        ' the column default apply.
                        paramName = "UserData"
                        If recCustomer.UserData <> "" Then
                            .Parameters.Add(New OracleParameter(paramName, recCustomer.UserData))
                            strFieldList &= "," & paramName
                            strValueList &= ",:" & paramName
                        End If

                        ' With this setting on, LSData records how the source row looks. Equal
                        ' creation and modification times give "QBAdded", and a modification later
                        ' than creation gives "QBUpdated". If TimeModified is earlier than
                        ' TimeCreated, LSData is left out entirely.
                        If gSetLSDataQBAddedQBUpdated = True Then
                            ' DateTime.Parse throws when either time is empty or unreadable. With
                            ' the setting on, a customer with a missing timestamp is therefore
                            ' never inserted.
                            If (DateTime.Parse(recCustomer.TimeCreated) = DateTime.Parse(recCustomer.TimeModified)) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBAdded"))
                                strFieldList &= ",LSData"
                                strValueList &= ",:LSData"
                            ElseIf (DateTime.Parse(recCustomer.TimeCreated) < DateTime.Parse(recCustomer.TimeModified)) Then
                                .Parameters.Add(New OracleParameter("LSData", "QBUpdated"))
                                strFieldList &= ",LSData"
                                strValueList &= ",:LSData"
                            End If
                        End If

                        ' strFieldList and strValueList already hold their separators, so they are
                        ' wrapped only in the parentheses and the VALUES keyword.
                        strSQL &= strFieldList & " ) VALUES ( " & strValueList & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        ' At this point Parameters holds, in order, one value per listed column.
                        ' The non-empty standard fields come first, then the fifteen custom
                        ' fields, then UserData and LSData when they were added.
                        .CommandText = strSQL
                    End With

                    commandOracle.ExecuteNonQuery()

                    ' This counts inserted statements. Together with gRowsUpdated it drives the
                    ' RecordEvent progress below.
                    gRowsAdded += 1

                End If

                ' Progress is the number of customers written so far out of gtotalRecord.
                ' Customers that failed do not advance it.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' Child counts are added only here, after the customer row succeeded. A customer
                ' that failed adds nothing to the progress totals, but it is still visited by the
                ' child passes below.
                shipToAddressCount += recCustomer.shipToAddressRetList.Count
                additionalContactCount += recCustomer.additionalContactList.Count
                contactsRetCount += recCustomer.contactsRetList.Count
                ' Example: two customers with 2 and 3 notes make additionalNotesCount 5, provided
                ' both customer rows were written. If the second one failed, the total stays 2,
                ' although its 3 notes are still inserted in the notes pass.
                additionalNotesCount += recCustomer.additionalNotesRetList.Count

            Catch ex As Exception

                ' The log holds the SQL text with its ":name" placeholders, not the bound values.
                ' Only the ListID identifies the record.
                glog.LogEntry(gError, "Error Populating Oracle Server db. ListID:" & recCustomer.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                ' After logging, the loop continues with the next customer. One bad record does
                ' not stop the run.
                NewError(TableNameQB, "Populating Oracle", ex.Message, "")

            End Try

        Next recCustomer

        ' The child tables are written in separate passes after every customer row has been
        ' attempted, one pass per table. Each pass walks the full list again, including customers
        ' whose own write failed above.
        If gSupportSubTablesPopulate = True Then
            ' The passes run in a fixed order: ship-to addresses, additional contacts, contacts,
            ' then notes. Each pass finishes every customer before the next begins. A cancel
            ' noticed in a later pass therefore leaves the earlier child tables already rewritten
            ' for the whole list.
            For Each recCustomer As Customer In _customerList
                ' Populate ShipToAddress table for each Customer

                If recCustomer.shipToAddressRetList.Count > 0 Then

                    ' There is one Try per customer per child table, so a failure ends only this
                    ' customer's ship-to addresses and the pass continues with the next customer.
                    Try
                        ' In the child passes, cancellation is checked once per customer, not per
                        ' child row.
                        If gCancel = True Then
                            ' This check sits inside the Count > 0 branch. A customer with an
                            ' empty list goes through the Else delete without consulting gCancel,
                            ' and the cancel is only noticed at the next customer that has rows.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Existing rows are deleted before the new ones are inserted, so the table
                        ' ends up holding exactly this list. A customer with an empty list never
                        ' reaches this point; its stored addresses are deleted in the Else branch
                        ' below.
                        DeleteChildRecordFromDB("shiptoaddressret", recCustomer.ListID)
                        ' ChildTableEvent names the table before its rows are sent, and the
                        ' matching ChildTableEvent("") follows the last row. Listeners thus get a
                        ' start and an end for each customer's batch.
                        RaiseEvent ChildTableEvent("ShipToAddress")
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")

                        ' This counter restarts for each customer, while the total in
                        ' shipToAddressCount spans the whole batch.
                        Dim shipToAddressRecordCount As Long = 0

                        ' The addresses are inserted in list order, one statement each. Nothing
                        ' here sorts them or checks their SeqNum values for duplicates.
                        For Each recShipToAddress As ShipToAddressRet In recCustomer.shipToAddressRetList

                            shipToAddressRecordCount += 1
                            ' Example: customers with 2 and 3 addresses make shipToAddressCount 5.
                            ' The events arrive as (1,5), (2,5), then (1,5), (2,5), (3,5), because
                            ' the counter restarts for each customer while the total does not.
                            RaiseEvent ChildRecordEvent(shipToAddressRecordCount, shipToAddressCount)

                            ' These lists are shared with the customer pass and every other child
                            ' pass, so they are cleared per row.
                            strFieldList = ""
                            strValueList = ""

                            strSQL = "INSERT INTO shiptoaddressret ( "

                            ' Whatever command commandOracle last held is disposed before a new
                            ' one replaces it. For the first address of the pass, that may be a
                            ' command left from the customer loop.
                            If commandOracle IsNot Nothing Then commandOracle.Dispose()
                            commandOracle = New OracleCommand
                            With commandOracle
                                Dim paramName As String = ""

                                ' Name is the only column here written without a leading comma, so
                                ' it must stay first for the lists to be well formed.
                                paramName = "Name"
                                If recShipToAddress.Name <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Name))
                                    strFieldList &= paramName
                                    strValueList &= ":" & paramName
                                End If

                                paramName = "Addr1"
                                If recShipToAddress.Addr1 <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Addr1))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Addr2"
                                If recShipToAddress.Addr2 <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Addr2))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Addr3"
                                If recShipToAddress.Addr3 <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Addr3))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Addr4"
                                If recShipToAddress.Addr4 <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Addr4))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Addr5"
                                If recShipToAddress.Addr5 <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Addr5))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "City"
                                If recShipToAddress.City <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.City))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "State"
                                If recShipToAddress.State <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.State))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "PostalCode"
                                If recShipToAddress.PostalCode <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.PostalCode))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Country"
                                If recShipToAddress.Country <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Country))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Notes"
                                If recShipToAddress.Notes <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.Notes))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "DefaultShipTo"
                                If recShipToAddress.DefaultShipTo <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.DefaultShipTo))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' PARENT_IDKEY is taken from the child object itself, not from the
                                ' customer being looped over.
                                paramName = "PARENT_IDKEY"
                                If recShipToAddress.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.PARENT_IDKEY))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "SeqNum"
                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out. Other values are sent as text.
                                If recShipToAddress.SeqNum <> -1 Then
                                    ' Example: a SeqNum of 0 is bound as "0". Only -1 counts as
                                    ' absent, so zero and positive numbers are always written.
                                    .Parameters.Add(New OracleParameter(paramName, recShipToAddress.SeqNum.ToString))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' The statement looks like "INSERT INTO shiptoaddressret (
                                ' Name,Addr1,SeqNum ) VALUES ( :Name,:Addr1,:SeqNum )".
                                strSQL &= strFieldList & " ) VALUES ( " & strValueList & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' Each address is a separate statement. If one fails, the addresses
                            ' inserted before it remain, while those after it are not written for
                            ' this customer.
                            commandOracle.ExecuteNonQuery()

                        Next recShipToAddress

                        ' This line is reached only when every address was inserted. When an
                        ' insert throws, control goes to the Catch, and no ChildTableEvent("") is
                        ' raised for this customer.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception

                        ' strSQL holds the text of the insert that failed. If
                        ' DeleteChildRecordFromDB threw before any insert for this customer,
                        ' strSQL still holds the last statement built earlier, possibly one from
                        ' the customer loop.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. ListID:" & recCustomer.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "")

                    End Try

                Else
                    ' This delete is outside any Try. An exception raised here is not caught in
                    ' this method and ends the whole run, leaving later customers and later passes
                    ' unprocessed.
                    DeleteChildRecordFromDB("shiptoaddressret", recCustomer.ListID)
                End If

            Next recCustomer

            ' The additional-contact pass follows the same delete-then-insert pattern. A
            ' customer whose list is empty only has its stored rows deleted.
            For Each recCustomer As Customer In _customerList
                ' Populate Sub Table AdditionalContactRef
                If recCustomer.additionalContactList.Count > 0 Then
                    ' There is one Try per customer, as in the ship-to pass. A failure on any
                    ' contact ends this customer's additional contacts, and the pass moves to the
                    ' next customer.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The delete is keyed by the customer's ListID, and it happens before any
                        ' insert for this customer.
                        DeleteChildRecordFromDB("additionalcontactret", recCustomer.ListID)
                        RaiseEvent ChildTableEvent("AdditionalContactRef")
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' The counter restarts for each customer while additionalContactCount
                        ' spans the whole batch, so the reported pairs follow the same pattern as
                        ' in the ship-to pass.
                        Dim additionalContactRecordCount As Long = 0

                        For Each recAdditionalContactRef As AdditionalContact In recCustomer.additionalContactList

                            additionalContactRecordCount += 1
                            ' Each contact raises ChildRecordEvent before its insert is attempted.
                            ' A contact that then fails has already been counted in the progress
                            ' reported.
                            RaiseEvent ChildRecordEvent(additionalContactRecordCount, additionalContactCount)

                            strFieldList = ""
                            strValueList = ""

                            strSQL = "INSERT INTO additionalcontactret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                Dim paramName As String = ""

                                ' ContactName is the only column written without a leading comma,
                                ' so it has to stay first.
                                paramName = "ContactName"
                                If recAdditionalContactRef.ContactName <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.ContactName))
                                    strFieldList &= paramName
                                    strValueList &= ":" & paramName
                                End If

                                paramName = "ContactValue"
                                If recAdditionalContactRef.ContactValue <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.ContactValue))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "PARENT_IDKEY"
                                ' PARENT_IDKEY is read from the contact object, while the delete
                                ' above used the customer's ListID. The two values are not
                                ' compared here.
                                If recAdditionalContactRef.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.PARENT_IDKEY))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' A SeqNum of -1 means the value is absent, and the column is
                                ' omitted as in the other child tables.
                                paramName = "SeqNum"
                                If recAdditionalContactRef.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.SeqNum.ToString))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' With all four values set, the statement reads "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' :ContactName,:ContactValue,:PARENT_IDKEY,:SeqNum )".
                                strSQL &= strFieldList & " ) VALUES ( " & strValueList & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' A failure here skips the remaining contacts for this customer only.
                            commandOracle.ExecuteNonQuery()

                        Next recAdditionalContactRef

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception

                        glog.LogEntry(gError, "Error Populating Oracle Server db. ListID:" & recCustomer.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "")
                    End Try

                Else
                    ' As in the ship-to pass, this Else delete is outside the Try, so an exception
                    ' here leaves the method entirely.
                    DeleteChildRecordFromDB("additionalcontactret", recCustomer.ListID)
                End If
            Next

            ' The contacts pass writes each contact row and then that contact's own additional
            ' contacts. Both are in one Try, so a failure stops the rest of this customer's
            ' contacts.
            For Each recCustomer As Customer In _customerList
                ' Populate Sub Table ContactsRet
                If recCustomer.contactsRetList.Count > 0 Then
                    ' A single Try covers the delete, every contact insert, and every nested
                    ' delete and insert for this customer.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Only the customer's contact rows are deleted here. Each contact's nested
                        ' rows are deleted separately, inside the loop.
                        DeleteChildRecordFromDB("contactsret", recCustomer.ListID)
                        RaiseEvent ChildTableEvent("ContactsRet")
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        ' This counter restarts for each customer, while contactsRetCount is the
                        ' batch-wide total.
                        Dim contactsRetCounter As Long = 0

                        ' Contacts are handled one at a time. Each contact is inserted, then its
                        ' stored nested rows are deleted, then its nested rows are inserted,
                        ' before the loop moves on to the next contact.
                        For Each recContactRet As ContactsRet In recCustomer.contactsRetList

                            contactsRetCounter += 1
                            ' Example: a customer with 3 contacts in a batch total of 8 reports
                            ' (1,8), (2,8) and (3,8), and the next customer's contacts start again
                            ' at 1.
                            RaiseEvent ChildRecordEvent(contactsRetCounter, contactsRetCount)

                            strFieldList = ""
                            strValueList = ""
                            strSQL = "INSERT INTO contactsret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                Dim paramName As String = ""

                                ' ListID is the only column here written without a leading comma,
                                ' so it has to stay first.
                                paramName = "ListID"
                                ' The contact's ListID is used twice: here as a column, and after
                                ' the insert as the key of the nested delete. A contact with an
                                ' empty ListID leaves the column out and passes that same empty
                                ' value to the delete.
                                If recContactRet.ListID <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.ListID))
                                    strFieldList &= paramName
                                    strValueList &= ":" & paramName
                                End If

                                paramName = "TimeCreated"
                                If recContactRet.TimeCreated <> "" Then
                                    ' An unreadable date throws, and this contact and every later
                                    ' one for the customer are skipped.
                                    .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recContactRet.TimeCreated)))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "TimeModified"
                                If recContactRet.TimeModified <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recContactRet.TimeModified)))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "EditSequence"
                                If recContactRet.EditSequence <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.EditSequence))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' Contact here is the contact row's own text column. It is
                                ' separate from the Contact column on the customer row.
                                paramName = "Contact"
                                If recContactRet.Contact <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.Contact))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Salutation"
                                If recContactRet.Salutation <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.Salutation))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "FirstName"
                                If recContactRet.FirstName <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.FirstName))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "MiddleName"
                                If recContactRet.MiddleName <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.MiddleName))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "LastName"
                                If recContactRet.LastName <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.LastName))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "JobTitle"
                                If recContactRet.JobTitle <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.JobTitle))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' PARENT_IDKEY comes from the contact object itself, as in the
                                ' other child tables, and is left out when empty.
                                paramName = "PARENT_IDKEY"
                                If recContactRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.PARENT_IDKEY))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "SeqNum"
                                If recContactRet.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter(paramName, recContactRet.SeqNum.ToString))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' With ListID, Contact and SeqNum set, the statement reads "INSERT
                                ' INTO contactsret ( ListID,Contact,SeqNum ) VALUES (
                                ' :ListID,:Contact,:SeqNum )".
                                strSQL &= strFieldList & " ) VALUES ( " & strValueList & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' The contact row is inserted before its nested rows, so its ListID
                            ' already exists by the time those rows are written.
                            commandOracle.ExecuteNonQuery()

                            ' Populate Sub Table AdditionalContactRef (child of ContactsRet)
                            ' Delete existing sub-table record first
                            DeleteChildRecordFromDB("additionalcontactret", recContactRet.ListID)
                            ' The nested delete just above is keyed by the contact's ListID, not
                            ' the customer's, and it runs even when this list is empty. That
                            ' clears the contact's stored additional contacts whenever the contact
                            ' is written.
                            For Each recAdditionalContactRef As AdditionalContact In recContactRet.additionalContactList

                                ' The lists are cleared for every nested row. The contact's own
                                ' statement has already been executed, so its text is no longer
                                ' needed.
                                strFieldList = ""
                                strValueList = ""

                                ' These nested rows go into the same additionalcontactret table as
                                ' the customer-level ones. They are told apart only by the key
                                ' used for the delete and by PARENT_IDKEY.
                                strSQL = "INSERT INTO additionalcontactret ( "

                                ' commandOracle now points to the nested command, and the contact
                                ' command it replaces has already run. strSQL is overwritten too,
                                ' so a later failure logs only the nested statement.
                                commandOracle = New OracleCommand
                                With commandOracle

                                    Dim paramName As String = ""

                                    ' ContactName is the only column written without a leading
                                    ' comma, so it has to stay first, as in the customer-level
                                    ' loop.
                                    paramName = "ContactName"
                                    If recAdditionalContactRef.ContactName <> "" Then
                                        .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.ContactName))
                                        strFieldList &= paramName
                                        strValueList &= ":" & paramName
                                    End If

                                    paramName = "ContactValue"
                                    If recAdditionalContactRef.ContactValue <> "" Then
                                        .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.ContactValue))
                                        strFieldList &= "," & paramName
                                        strValueList &= ",:" & paramName
                                    End If

                                    paramName = "PARENT_IDKEY"
                                    ' PARENT_IDKEY is taken from the nested object rather than
                                    ' from recContactRet, so the row's parent link is whatever the
                                    ' nested object carries.
                                    If recAdditionalContactRef.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.PARENT_IDKEY))
                                        strFieldList &= "," & paramName
                                        strValueList &= ",:" & paramName
                                    End If

                                    paramName = "SeqNum"
                                    If recAdditionalContactRef.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter(paramName, recAdditionalContactRef.SeqNum.ToString))
                                        strFieldList &= "," & paramName
                                        strValueList &= ",:" & paramName
                                    End If

                                    ' Example: with only ContactName and ContactValue set, the
                                    ' statement is "INSERT INTO additionalcontactret (
                                    ' ContactName,ContactValue ) VALUES (
                                    ' :ContactName,:ContactValue )".
                                    strSQL &= strFieldList & " ) VALUES ( " & strValueList & " )"

                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strSQL
                                End With

                                ' Nested rows do not raise ChildRecordEvent. Progress advances
                                ' only once per contact.
                                commandOracle.ExecuteNonQuery()

                            Next recAdditionalContactRef

                        Next recContactRet

                        ' This is raised once per customer, after all its contacts and their
                        ' nested rows succeed. A failure anywhere in between goes to the Catch
                        ' instead.
                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' A nested failure leaves the current contact row and any nested rows
                        ' before it in place. The remaining nested rows and all later contacts of
                        ' this customer are not written.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. ListID:" & recCustomer.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "")
                    End Try

                Else
                    ' Only contactsret rows keyed by the customer's ListID are deleted here.
                    ' Additional contacts stored under those contacts' ListIDs are not passed to
                    ' any delete in this branch.
                    DeleteChildRecordFromDB("contactsret", recCustomer.ListID)
                End If

            Next recCustomer

            ' The notes pass follows the same delete-then-insert pattern. A customer whose notes
            ' list is empty only has its stored rows deleted.
            For Each recCustomer As Customer In _customerList
                ' Populate Sub Table AdditionalNotesRet for each Customer
                If recCustomer.additionalNotesRetList.Count > 0 Then

                    ' The Try has the same shape as in the other passes. One customer's notes fail
                    ' together, and the next customer is still processed.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The customer's stored notes are removed before the new ones are written,
                        ' so the table ends up matching this list.
                        DeleteChildRecordFromDB("additionalnotesret", recCustomer.ListID)
                        RaiseEvent ChildTableEvent("AdditionalNotesRet")
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        Dim additionalNotesRetCounter As Long = 0

                        For Each recAdditionalNotesRet As AdditionalNotesRet In recCustomer.additionalNotesRetList

                            additionalNotesRetCounter += 1
                            ' Example: a customer with 2 notes in a batch of 5 reports (1,5) and
                            ' (2,5), and the next customer's notes start again at 1.
                            RaiseEvent ChildRecordEvent(additionalNotesRetCounter, additionalNotesCount)

                            strFieldList = ""
                            strValueList = ""

                            strSQL = "INSERT INTO additionalnotesret ( "

                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()

                                Dim paramName As String = ""

                                ' NoteID is the only column written without a leading comma, so it
                                ' has to stay first.
                                paramName = "NoteID"
                                If recAdditionalNotesRet.NoteID <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalNotesRet.NoteID))
                                    strFieldList &= paramName
                                    strValueList &= ":" & paramName
                                End If

                                paramName = "DateNote"
                                If recAdditionalNotesRet.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture. A bad value
                                    ' throws and skips the remaining notes for this customer.
                                    .Parameters.Add(New OracleParameter(paramName, Convert.ToDateTime(recAdditionalNotesRet.DateNote)))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "Notes"
                                ' This Notes is the note row's own text. It is separate from the
                                ' Notes column on the customer row written in the first loop.
                                If recAdditionalNotesRet.Notes <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalNotesRet.Notes))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                paramName = "PARENT_IDKEY"
                                If recAdditionalNotesRet.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalNotesRet.PARENT_IDKEY))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' A SeqNum of -1 leaves the column out. Other values are sent as
                                ' text.
                                paramName = "SeqNum"
                                If recAdditionalNotesRet.SeqNum <> -1 Then
                                    ' Example: a SeqNum of 2 is bound as "2". A SeqNum of -1
                                    ' leaves the column out, so the row gets the column's default
                                    ' or NULL.
                                    .Parameters.Add(New OracleParameter(paramName, recAdditionalNotesRet.SeqNum.ToString))
                                    strFieldList &= "," & paramName
                                    strValueList &= ",:" & paramName
                                End If

                                ' With NoteID, DateNote and Notes set, the statement reads "INSERT
                                ' INTO additionalnotesret ( NoteID,DateNote,Notes ) VALUES (
                                ' :NoteID,:DateNote,:Notes )".
                                strSQL &= strFieldList & " ) VALUES ( " & strValueList & " )"

                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' Each note is a separate statement. Notes already inserted for this
                            ' customer remain if a later one fails.
                            commandOracle.ExecuteNonQuery()

                        Next recAdditionalNotesRet

                        RaiseEvent ChildTableEvent("")

                    Catch ex As Exception
                        ' The logged ListID is the customer's, even when the failing row was a
                        ' note, so the log points to the parent record.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. ListID:" & recCustomer.ListID & ". " & strSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "")
                    End Try

                Else
                    ' This is the last delete of the method, and like the other Else deletes it is
                    ' outside the Try. Once this pass ends, the method returns without raising any
                    ' further event.
                    DeleteChildRecordFromDB("additionalnotesret", recCustomer.ListID)
                End If
            Next recCustomer
        End If
    End Sub

#End Region

End Class
