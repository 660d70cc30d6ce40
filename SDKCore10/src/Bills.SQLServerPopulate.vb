Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Partial Public Class Bills
    ''' <summary>
    ''' Writes each bill header, updating it if its TxnID is found and inserting it otherwise. When
    ''' gSupportSubTablesPopulate is set, it then replaces child rows in four passes: linked
    ''' transactions, expense lines, item lines, and item group lines with their nested item lines.
    ''' oConnSQL is used as given and nothing here opens it, so it must already be open; a closed
    ''' connection throws on the first command. Every statement commits on its own with no
    ''' transaction, so rows written before an error or a cancel stay written.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _billList As List(Of Bill))
        ' Holds the statement being built at any moment, first for the bill header and then for
        ' each child row in turn. Every Catch block logs its contents, so the log shows whatever
        ' text was last assigned here when the exception was thrown.
        Dim commandText As String = ""
        ' Holds only the COUNT query sent before each header write. The Catch blocks never log it;
        ' they print commandText, which this query leaves untouched.
        Dim commandText2 As String = ""
        ' columnText and valuesText are the two halves of every INSERT in this method: the column
        ' list and the matching list of parameter names. They are joined with " ) VALUES ( " only
        ' after every optional field has been checked.
        Dim columnText As String = ""
        ' Each @name appended here needs a parameter of exactly that name on the command. If one
        ' is missing, SQL Server rejects the statement for an undeclared variable and the row is
        ' logged as an error.
        Dim valuesText As String = ""
        ' Declared as Object so it can hold the boxed ExecuteScalar result. It starts at 0, the
        ' value that selects the INSERT branch.
        Dim fieldCounter As Object = 0
        ' These four totals are summed in the header loop for every bill whose header statement
        ' did not throw. They are then passed as the second argument of ChildRecordEvent. Example:
        ' three bills with 2, 0 and 5 linked transactions give lineCounter = 7.
        Dim lineCounter As Long = 0
        ' Sums itemGroupLineRetList counts, so it counts group lines only. The item lines nested
        ' inside each group are not added to any of the four totals.
        Dim lineGroupCounter As Long = 0
        ' Example: two bills with 4 and 1 expense lines, both headers written, give 5. The expense
        ' pass then reports 1 to 4 and then 1 to 1, each against that 5.
        Dim lineExpenseCounter As Long = 0
        ' Counts the plain item lines only. It is the total used by the item line pass, which also
        ' leaves out nested group item lines.
        Dim lineItemCounter As Long = 0

        ' Each bill has its own Try, so a bill that fails to parse or write is logged and the loop
        ' goes on with the next bill.
        For Each billItem As Bill In _billList
            ' The Try covers the count query, the statement build, the execute and the counter
            ' updates. Any of them failing skips everything after it for this bill, including
            ' RecordEvent and the four child totals.
            Try

                ' Raised once per bill, before the cancel check, so the status changes even when
                ' the run stops here.
                RaiseEvent StatusEvent("Sending to database: Bill")

                ' Checked once per bill, before any database work for it. Exit Sub also skips all
                ' child passes, so the child tables are not refreshed for bills whose headers were
                ' already written in this run.
                If gCancel Then
                    ' Listeners are told of the cancel before the method returns. No counter or
                    ' event for the current bill comes after it.
                    RaiseEvent CancelEvent()
                    ' Returns from the whole method, not just the loop, so none of the child
                    ' passes run even when gSupportSubTablesPopulate is set.
                    Exit Sub
                End If

                ' If Update only or Add and Update, then look to see if the TxnID already exists in the database
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then

                    ' The TxnID is passed as a parameter, so its text is never part of the SQL
                    ' string.
                    commandText2 = "SELECT COUNT(*) FROM bill WHERE TxnID = @TxnID"
                    ' commandSQL is not declared in this method and is reassigned for every
                    ' statement in it. Each New SqlCommand replaces the command object used
                    ' before.
                    commandSQL = New SqlCommand(commandText2, oConnSQL)
                    ' AddWithValue with a Nothing value leaves the parameter without a value, and
                    ' SQL Server then rejects the command for a missing @TxnID. The If sends an
                    ' empty string instead, so a bill without a TxnID counts the rows whose TxnID
                    ' is empty.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(billItem.TxnID, ""))
                    ' COUNT(*) comes back as a boxed Integer. fieldCounter is an Object so it can
                    ' hold that value, and the "> 0" test below compares it late-bound.
                    fieldCounter = commandSQL.ExecuteScalar
                End If

                ' If the count query has never run in this call, fieldCounter still holds its
                ' starting 0 and the bill is inserted. Once the query has run, the value from its
                ' latest run is used. Any count above zero picks the UPDATE, so 2 rows sharing the
                ' TxnID still update. A late-bound Object comparison like this compiles only with
                ' Option Strict Off.
                If fieldCounter > 0 Then

                    ' The Replace further down matches this exact prefix, "UPDATE bill Set ",
                    ' including its trailing space. If either string changes, the other has to
                    ' change with it.
                    commandText = "UPDATE bill Set "

                    'Instantiate SqlCommand object
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the only SET fragment without a leading comma, and every
                        ' later fragment starts with ",". TimeCreated must therefore stay first.
                        ' Example with only TimeCreated and EditSequence present among the
                        ' optional fields: "UPDATE bill Set TimeCreated
                        ' =@TimeCreated,EditSequence=@EditSequence,VendorRef_ListID=@VendorRef_ListID,...".
                        If billItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text that does
                            ' not parse throws a FormatException, which lands in the Catch below,
                            ' so the whole bill header is skipped and logged.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(billItem.TimeCreated))
                            ' SQL Server ignores the space before "=". This is the one fragment
                            ' that can open the SET list without a comma.
                            commandText &= "TimeCreated =@TimeCreated"
                        End If

                        ' In Visual Basic a Nothing string compares equal to "", so a property
                        ' that was never set is treated like an empty one, both here and in every
                        ' other <> "" test in this method.
                        If billItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(billItem.TimeModified))
                            ' When TimeCreated is empty this becomes the first fragment. Its
                            ' leading comma is then the one removed by the Replace below.
                            commandText &= ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence goes through as text without parsing, so this block cannot
                        ' throw for a bad format.
                        If billItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", billItem.EditSequence)
                            commandText &= ",EditSequence=@EditSequence"
                        End If
                        If billItem.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers that fit in an Int32. Text
                            ' such as "12.0", or a value above 2147483647, throws, and the bill is
                            ' skipped through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(billItem.TxnNumber))
                            ' Integer.Parse uses the current culture and allows white space around
                            ' the number and a leading sign, so " 42 " and "-7" both parse.
                            commandText &= ",TxnNumber=@TxnNumber"
                        End If
                        ' From here on, the vendor reference, address, AP account, currency,
                        ' RefNumber, terms and memo fields are always in the SET list. An empty
                        ' source value is sent as DBNull, so a field that is empty in the source
                        ' becomes NULL in the table. Dates, amounts, flags, TxnNumber, the sales
                        ' tax code, ExternalGUID and UserData are left out when empty, so the row
                        ' keeps what it already holds for them.
                        If billItem.VendorRef_ListID <> "" Then
                            ' A String value makes AddWithValue type the parameter as NVarChar.
                            ' SQL Server converts it to the column's type when the row is written.
                            .Parameters.AddWithValue("@VendorRef_ListID", billItem.VendorRef_ListID)
                        Else
                            ' Convert.DBNull is DBNull.Value, which ADO.NET sends as SQL NULL.
                            ' Unlike a Nothing value, it counts as a parameter value, so the
                            ' placeholder appended below always has something bound to it.
                            .Parameters.AddWithValue("@VendorRef_ListID", Convert.DBNull)
                        End If
                        ' Appended outside the If, so the column is always set, either to the text
                        ' or to NULL. Example: a stored VendorRef_ListID becomes NULL when the
                        ' incoming bill has none.
                        commandText &= ",VendorRef_ListID=@VendorRef_ListID"
                        ' The list ID and the full name are handled separately. One can become
                        ' NULL while the other keeps text.
                        If billItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", billItem.VendorRef_FullName)
                        Else
                            .Parameters.AddWithValue("@VendorRef_FullName", Convert.DBNull)
                        End If
                        commandText &= ",VendorRef_FullName=@VendorRef_FullName"
                        ' Every address field from Addr1 through Note follows the same
                        ' always-written pattern. A bill with only Addr1 and City therefore clears
                        ' the other address columns to NULL on update.
                        If billItem.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", billItem.VendorAddress_Addr1)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr1", Convert.DBNull)
                        End If
                        ' Appended whether or not Addr1 had a value, matching the parameter that
                        ' one of the two branches above always adds.
                        commandText &= ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        If billItem.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", billItem.VendorAddress_Addr2)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr2", Convert.DBNull)
                        End If
                        commandText &= ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        If billItem.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", billItem.VendorAddress_Addr3)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr3", Convert.DBNull)
                        End If
                        commandText &= ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        If billItem.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", billItem.VendorAddress_Addr4)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr4", Convert.DBNull)
                        End If
                        ' Same rule as the lines before it: text if present, otherwise NULL. The
                        ' column is always in the SET list.
                        commandText &= ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        If billItem.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", billItem.VendorAddress_Addr5)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Addr5", Convert.DBNull)
                        End If
                        commandText &= ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        If billItem.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", billItem.VendorAddress_City)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_City", Convert.DBNull)
                        End If
                        ' City is always in the SET list, so an empty City clears the stored one.
                        commandText &= ",VendorAddress_City=@VendorAddress_City"
                        If billItem.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", billItem.VendorAddress_State)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_State", Convert.DBNull)
                        End If
                        commandText &= ",VendorAddress_State=@VendorAddress_State"
                        If billItem.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", billItem.VendorAddress_PostalCode)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", Convert.DBNull)
                        End If
                        ' PostalCode is bound as text, so leading zeros in the source value are
                        ' kept.
                        commandText &= ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        If billItem.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", billItem.VendorAddress_Country)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Country", Convert.DBNull)
                        End If
                        ' Country is always in the SET list, written as text or NULL.
                        commandText &= ",VendorAddress_Country=@VendorAddress_Country"
                        If billItem.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", billItem.VendorAddress_Note)
                        Else
                            .Parameters.AddWithValue("@VendorAddress_Note", Convert.DBNull)
                        End If
                        ' Note closes the always-written address group. The fields after it each
                        ' have their own rule.
                        commandText &= ",VendorAddress_Note=@VendorAddress_Note"
                        ' The APAccountRef pair follows the same always-written rule as the vendor
                        ' reference, so a missing account clears the stored one.
                        If billItem.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", billItem.APAccountRef_ListID)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_ListID", Convert.DBNull)
                        End If
                        commandText &= ",APAccountRef_ListID=@APAccountRef_ListID"
                        If billItem.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", billItem.APAccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@APAccountRef_FullName", Convert.DBNull)
                        End If
                        commandText &= ",APAccountRef_FullName=@APAccountRef_FullName"
                        ' Dates are not in the always-written group: an empty TxnDate leaves the
                        ' stored date as it was. The text is parsed with the current culture, so
                        ' its day and month order must match that culture.
                        If billItem.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(billItem.TxnDate))
                            commandText &= ",TxnDate=@TxnDate"
                        End If
                        ' DueDate follows the same rule as TxnDate. It is written only when
                        ' present and is parsed with the current culture.
                        If billItem.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(billItem.DueDate))
                            commandText &= ",DueDate=@DueDate"
                        End If
                        If billItem.AmountDue <> "" Then
                            ' Convert.ToDecimal also uses the current culture, so the source text
                            ' must use that culture's decimal separator. For example, "1234.50"
                            ' reads as 1234.50 under a culture whose separator is ".".
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(billItem.AmountDue))
                            ' Convert.ToDecimal also accepts group separators and a sign, so
                            ' "1,234.50" reads as 1234.50 where "," groups digits and "." marks
                            ' decimals. Exponent forms such as "1E3" are not accepted and throw.
                            commandText &= ",AmountDue=@AmountDue"
                        End If
                        ' The CurrencyRef pair is always written, so a bill with no currency sets
                        ' both columns to NULL.
                        If billItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", billItem.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        commandText &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        If billItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", billItem.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        commandText &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        ' Parsed like AmountDue. A Decimal value makes AddWithValue type the
                        ' parameter as Decimal.
                        If billItem.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(billItem.ExchangeRate))
                            commandText &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If billItem.ClearExpenseLines <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case and with surrounding white space. Values such as "1",
                            ' "0" or "Y" throw a FormatException and skip the bill.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(billItem.ClearExpenseLines))
                            ' A Boolean value is sent as a SQL bit: True as 1, False as 0.
                            commandText &= ",ClearExpenseLines=@ClearExpenseLines"
                        End If
                        ' Parsed by the same Convert.ToBoolean rules as ClearExpenseLines. Only
                        ' "True" or "False" text is accepted.
                        If billItem.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(billItem.ClearItemLines))
                            commandText &= ",ClearItemLines=@ClearItemLines"
                        End If
                        ' Parsed like AmountDue. An empty value keeps the stored amount.
                        If billItem.AmountDueInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(billItem.AmountDueInHomeCurrency))
                            commandText &= ",AmountDueInHomeCurrency=@AmountDueInHomeCurrency"
                        End If
                        If billItem.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", billItem.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        ' Appended unconditionally, so RefNumber is always set, either to the text
                        ' or to NULL.
                        commandText &= ",RefNumber=@RefNumber"
                        ' The TermsRef pair is always written, so missing terms clear both
                        ' columns.
                        If billItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", billItem.TermsRef_ListID)
                        Else
                            .Parameters.AddWithValue("@TermsRef_ListID", Convert.DBNull)
                        End If
                        commandText &= ",TermsRef_ListID=@TermsRef_ListID"
                        If billItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", billItem.TermsRef_FullName)
                        Else
                            .Parameters.AddWithValue("@TermsRef_FullName", Convert.DBNull)
                        End If
                        commandText &= ",TermsRef_FullName=@TermsRef_FullName"
                        If billItem.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", billItem.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        ' In the UPDATE, Memo is unbracketed and bound as @Memo, while the INSERT
                        ' uses [Memo] and @FooMemo. In each branch only its own placeholder and
                        ' parameter have to agree.
                        commandText &= ",Memo=@Memo"
                        If billItem.IsTaxIncluded <> "" Then
                            ' Parsed like the other flags. An empty IsTaxIncluded keeps the stored
                            ' flag.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(billItem.IsTaxIncluded))
                            commandText &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The sales tax code, ExternalGUID and UserData are set only when
                        ' non-empty. An empty source value therefore keeps the stored value
                        ' instead of clearing it.
                        If billItem.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", billItem.SalesTaxCodeRef_ListID)
                            commandText &= ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If billItem.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", billItem.SalesTaxCodeRef_FullName)
                            commandText &= ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If billItem.IsPaid <> "" Then
                            ' Example: IsPaid " true " parses as True, since white space is
                            ' trimmed, and sets the bit to 1. An empty IsPaid leaves the stored
                            ' flag as it was.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(billItem.IsPaid))
                            commandText &= ",IsPaid=@IsPaid"
                        End If
                        If billItem.OpenAmount <> "" Then
                            ' Parsed like AmountDue. A bad value throws, and the whole bill header
                            ' is skipped.
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(billItem.OpenAmount))
                            commandText &= ",OpenAmount=@OpenAmount"
                        End If
                        If billItem.ExternalGUID <> "" Then
                            ' ExternalGUID is sent as text and is not parsed as a Guid here. Any
                            ' conversion happens in SQL Server, and a failure there throws on the
                            ' execute.
                            .Parameters.AddWithValue("@ExternalGUID", billItem.ExternalGUID)
                            commandText &= ",ExternalGUID=@ExternalGUID"
                        End If
                        If billItem.UserData <> "" Then
                            ' UserData is bound as text and is set only when present.
                            .Parameters.AddWithValue("@UserData", billItem.UserData)
                            commandText &= ",UserData=@UserData"
                        End If
                        ' Example: with TimeCreated empty and TimeModified present, the text
                        ' starts "UPDATE bill Set ,TimeModified=@TimeModified", and this Replace
                        ' turns it into "UPDATE bill Set TimeModified=@TimeModified". When
                        ' TimeCreated is present, the text is left unchanged.
                        commandText = commandText.Replace("UPDATE bill Set ,", "UPDATE bill Set ")
                        ' Keys the update on the same TxnID the count query matched, so only that
                        ' bill's header row is changed.
                        If billItem.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", billItem.TxnID)
                            commandText &= " WHERE TxnID=@TxnID"
                        End If

                        '  Complete the instantiation of the SqlCommand object 
                        ' and execute the query
                        .Connection = oConnSQL
                        ' Text tells ADO.NET that the string is a SQL statement rather than a
                        ' stored procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText is set only after every fragment is appended. The parameters
                        ' were added along the way and must match the placeholders in the final
                        ' text.
                        .CommandText = commandText
                    End With

                    ' gRowsUpdated advances only when the statement does not throw. On the error
                    ' path below, both row counters stay as they were.
                    commandSQL.ExecuteNonQuery()
                    ' Counted once per bill, not by the rows the statement affected. The return
                    ' value of ExecuteNonQuery is not read, so an UPDATE that matches 2 rows still
                    ' adds 1.
                    gRowsUpdated += 1
                Else
                    ' columnText and valuesText are shared by every statement in this method, so
                    ' they are cleared before each INSERT is built. Otherwise this bill's columns
                    ' would be appended to the previous statement's list.
                    columnText = ""
                    valuesText = ""
                    ' The opening parenthesis and its trailing space are part of the prefix, so
                    ' the column list goes straight after them.
                    commandText = "INSERT INTO bill ( "
                    'Instantiate SqlCommand object
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID is the only fragment without a leading comma, so it must stay
                        ' first in both columnText and valuesText. Each column and its parameter
                        ' are appended together, which keeps the two lists the same length and in
                        ' the same order. Example with TxnID, TimeCreated and AmountDue present
                        ' and all else empty: "INSERT INTO bill ( TxnID,TimeCreated,AmountDue )
                        ' VALUES ( @TxnID,@TimeCreated,@AmountDue )".
                        If billItem.TxnID <> "" Then
                            ' In the INSERT the TxnID is stored as a column value. In the UPDATE
                            ' it appears only in the WHERE clause.
                            .Parameters.AddWithValue("@TxnID", billItem.TxnID)
                            columnText &= "TxnID"
                            valuesText &= "@TxnID"
                        End If
                        If billItem.TimeCreated <> "" Then
                            ' Parsed with the current culture, as in the UPDATE. A failure throws
                            ' before any INSERT is sent, so no row is created.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(billItem.TimeCreated))
                            columnText &= ",TimeCreated"
                            valuesText &= ",@TimeCreated"
                        End If

                        If billItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(billItem.TimeModified))
                            columnText &= ",TimeModified"
                            valuesText &= ",@TimeModified"
                        End If
                        If billItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", billItem.EditSequence)
                            columnText &= ",EditSequence"
                            valuesText &= ",@EditSequence"
                        End If
                        If billItem.TxnNumber <> "" Then
                            ' Same Integer.Parse rules as in the UPDATE: whole numbers within the
                            ' Int32 range, with optional sign and surrounding white space.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(billItem.TxnNumber))
                            columnText &= ",TxnNumber"
                            valuesText &= ",@TxnNumber"
                        End If
                        ' Unlike the UPDATE, an empty reference field is left out of the INSERT
                        ' entirely. That column then takes its table default, or NULL if it has
                        ' none, rather than an explicit DBNull.
                        If billItem.VendorRef_ListID <> "" Then
                            ' Example: a bill with only TxnID and VendorRef_FullName gives the
                            ' column list "TxnID,VendorRef_FullName" and the values list
                            ' "@TxnID,@VendorRef_FullName".
                            .Parameters.AddWithValue("@VendorRef_ListID", billItem.VendorRef_ListID)
                            columnText &= ",VendorRef_ListID"
                            valuesText &= ",@VendorRef_ListID"
                        End If
                        If billItem.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", billItem.VendorRef_FullName)
                            columnText &= ",VendorRef_FullName"
                            valuesText &= ",@VendorRef_FullName"
                        End If
                        If billItem.APAccountRef_ListID <> "" Then
                            ' Left out when empty, unlike the UPDATE, which would write NULL here.
                            .Parameters.AddWithValue("@APAccountRef_ListID", billItem.APAccountRef_ListID)
                            columnText &= ",APAccountRef_ListID"
                            valuesText &= ",@APAccountRef_ListID"
                        End If
                        If billItem.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", billItem.APAccountRef_FullName)
                            columnText &= ",APAccountRef_FullName"
                            valuesText &= ",@APAccountRef_FullName"
                        End If
                        If billItem.TxnDate <> "" Then
                            ' An unparsable TxnDate throws here and skips the whole INSERT for
                            ' this bill.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(billItem.TxnDate))
                            columnText &= ",TxnDate"
                            valuesText &= ",@TxnDate"
                        End If
                        If billItem.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(billItem.DueDate))
                            columnText &= ",DueDate"
                            valuesText &= ",@DueDate"
                        End If
                        If billItem.AmountDue <> "" Then
                            ' Parsed like the UPDATE's AmountDue: current culture, with group
                            ' separators allowed and exponents rejected.
                            .Parameters.AddWithValue("@AmountDue", Convert.ToDecimal(billItem.AmountDue))
                            columnText &= ",AmountDue"
                            valuesText &= ",@AmountDue"
                        End If
                        If billItem.CurrencyRef_ListID <> "" Then
                            ' The CurrencyRef pair is optional in the INSERT. Each half is added
                            ' only when it has text.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", billItem.CurrencyRef_ListID)
                            columnText &= ",CurrencyRef_ListID"
                            valuesText &= ",@CurrencyRef_ListID"
                        End If
                        If billItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", billItem.CurrencyRef_FullName)
                            columnText &= ",CurrencyRef_FullName"
                            valuesText &= ",@CurrencyRef_FullName"
                        End If
                        If billItem.ExchangeRate <> "" Then
                            ' Parsed as a Decimal with the current culture, the same as in the
                            ' UPDATE.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(billItem.ExchangeRate))
                            columnText &= ",ExchangeRate"
                            valuesText &= ",@ExchangeRate"
                        End If
                        If billItem.ClearExpenseLines <> "" Then
                            ' Bound as a bit. Text other than "True" or "False" throws and skips
                            ' the bill.
                            .Parameters.AddWithValue("@ClearExpenseLines", Convert.ToBoolean(billItem.ClearExpenseLines))
                            columnText &= ",ClearExpenseLines"
                            valuesText &= ",@ClearExpenseLines"
                        End If
                        If billItem.ClearItemLines <> "" Then
                            .Parameters.AddWithValue("@ClearItemLines", Convert.ToBoolean(billItem.ClearItemLines))
                            columnText &= ",ClearItemLines"
                            valuesText &= ",@ClearItemLines"
                        End If
                        If billItem.AmountDueInHomeCurrency <> "" Then
                            ' Parsed like AmountDue. The column is left out when empty.
                            .Parameters.AddWithValue("@AmountDueInHomeCurrency", Convert.ToDecimal(billItem.AmountDueInHomeCurrency))
                            columnText &= ",AmountDueInHomeCurrency"
                            valuesText &= ",@AmountDueInHomeCurrency"
                        End If
                        If billItem.RefNumber <> "" Then
                            ' RefNumber is written only when present here. The UPDATE instead sets
                            ' it to NULL when it is empty.
                            .Parameters.AddWithValue("@RefNumber", billItem.RefNumber)
                            columnText &= ",RefNumber"
                            valuesText &= ",@RefNumber"
                        End If
                        If billItem.TermsRef_ListID <> "" Then
                            ' The TermsRef pair is optional in the INSERT. Each half is added only
                            ' when it has text.
                            .Parameters.AddWithValue("@TermsRef_ListID", billItem.TermsRef_ListID)
                            columnText &= ",TermsRef_ListID"
                            valuesText &= ",@TermsRef_ListID"
                        End If
                        If billItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", billItem.TermsRef_FullName)
                            columnText &= ",TermsRef_FullName"
                            valuesText &= ",@TermsRef_FullName"
                        End If
                        If billItem.Memo <> "" Then
                            ' The parameter name does not have to match the column name. Only the
                            ' name passed to AddWithValue and the name in valuesText must agree.
                            ' The brackets make SQL Server read Memo as a column identifier.
                            .Parameters.AddWithValue("@FooMemo", billItem.Memo)
                            columnText &= ",[Memo]"
                            valuesText &= ",@FooMemo"
                        End If
                        If billItem.IsTaxIncluded <> "" Then
                            ' Parsed with Convert.ToBoolean like the other flags.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(billItem.IsTaxIncluded))
                            columnText &= ",IsTaxIncluded"
                            valuesText &= ",@IsTaxIncluded"
                        End If
                        If billItem.SalesTaxCodeRef_ListID <> "" Then
                            ' Bound as text and added only when present, the same as in the
                            ' UPDATE.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", billItem.SalesTaxCodeRef_ListID)
                            columnText &= ",SalesTaxCodeRef_ListID"
                            valuesText &= ",@SalesTaxCodeRef_ListID"
                        End If
                        If billItem.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", billItem.SalesTaxCodeRef_FullName)
                            columnText &= ",SalesTaxCodeRef_FullName"
                            valuesText &= ",@SalesTaxCodeRef_FullName"
                        End If
                        If billItem.IsPaid <> "" Then
                            ' Parsed with Convert.ToBoolean. An empty IsPaid leaves the column to
                            ' its table default.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(billItem.IsPaid))
                            columnText &= ",IsPaid"
                            valuesText &= ",@IsPaid"
                        End If
                        ' Column order inside the INSERT does not matter as long as each column
                        ' and its value are appended together. The vendor address fields come
                        ' later here than in the UPDATE, with no effect on the stored row.
                        If billItem.VendorAddress_Addr1 <> "" Then
                            ' Address fields are optional in the INSERT. An empty Addr1 is simply
                            ' not listed.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", billItem.VendorAddress_Addr1)
                            columnText &= ",VendorAddress_Addr1"
                            valuesText &= ",@VendorAddress_Addr1"
                        End If
                        If billItem.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", billItem.VendorAddress_Addr2)
                            columnText &= ",VendorAddress_Addr2"
                            valuesText &= ",@VendorAddress_Addr2"
                        End If
                        If billItem.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", billItem.VendorAddress_Addr3)
                            columnText &= ",VendorAddress_Addr3"
                            valuesText &= ",@VendorAddress_Addr3"
                        End If
                        If billItem.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", billItem.VendorAddress_Addr4)
                            columnText &= ",VendorAddress_Addr4"
                            valuesText &= ",@VendorAddress_Addr4"
                        End If
                        If billItem.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", billItem.VendorAddress_Addr5)
                            columnText &= ",VendorAddress_Addr5"
                            valuesText &= ",@VendorAddress_Addr5"
                        End If
                        ' Each remaining address field is added on its own, so any subset of them
                        ' can appear in the column list.
                        If billItem.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", billItem.VendorAddress_City)
                            columnText &= ",VendorAddress_City"
                            valuesText &= ",@VendorAddress_City"
                        End If
                        If billItem.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", billItem.VendorAddress_State)
                            columnText &= ",VendorAddress_State"
                            valuesText &= ",@VendorAddress_State"
                        End If
                        ' PostalCode is bound as text, so leading zeros are kept.
                        If billItem.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", billItem.VendorAddress_PostalCode)
                            columnText &= ",VendorAddress_PostalCode"
                            valuesText &= ",@VendorAddress_PostalCode"
                        End If
                        If billItem.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", billItem.VendorAddress_Country)
                            columnText &= ",VendorAddress_Country"
                            valuesText &= ",@VendorAddress_Country"
                        End If
                        ' Note is the last address field. The fields after it are amounts and free
                        ' text.
                        If billItem.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", billItem.VendorAddress_Note)
                            columnText &= ",VendorAddress_Note"
                            valuesText &= ",@VendorAddress_Note"
                        End If
                        If billItem.OpenAmount <> "" Then
                            ' Parsed like AmountDue with the current culture.
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(billItem.OpenAmount))
                            columnText &= ",OpenAmount"
                            valuesText &= ",@OpenAmount"
                        End If
                        If billItem.ExternalGUID <> "" Then
                            ' Sent as text, the same as in the UPDATE.
                            .Parameters.AddWithValue("@ExternalGUID", billItem.ExternalGUID)
                            columnText &= ",ExternalGUID"
                            valuesText &= ",@ExternalGUID"
                        End If
                        If billItem.UserData <> "" Then
                            ' UserData is the last optional column. The statement text is
                            ' completed right after it.
                            .Parameters.AddWithValue("@UserData", billItem.UserData)
                            columnText &= ",UserData"
                            valuesText &= ",@UserData"
                        End If
                        '  Complete the instantiation of the SqlCommand object 
                        ' and execute the query
                        commandText += columnText & " ) VALUES ( " & valuesText & " )"
                        ' The connection is attached here rather than in the constructor. It must
                        ' already be open when ExecuteNonQuery runs.
                        .Connection = oConnSQL
                        ' Set last for the same reason as in the UPDATE: the statement text is
                        ' complete only after every optional column has been considered.
                        .CommandType = CommandType.Text
                        ' The command text now holds the full INSERT. It has to agree with the
                        ' parameters added above, one for each @name in valuesText.
                        .CommandText = commandText

                    End With

                    ' A duplicate key, or a value a column rejects, throws here. It is handled
                    ' like a parse error: logged, with no row counted.
                    commandSQL.ExecuteNonQuery()

                    ' Increment the RowsAdded global variable
                    gRowsAdded += 1

                End If

                ' Progress counts successful headers only. A failed bill does not advance it, so
                ' the first number can stay below gtotalRecord when the loop ends.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)
                ' These totals are added only after the header write succeeded, so a bill whose
                ' header threw adds nothing. Its child rows are still written in the passes below.
                lineCounter += billItem.linkedTxnList.Count
                ' Adds the bill's expense line count to the total used by the expense pass. A bill
                ' whose header threw is not counted, yet its lines are still written below.
                lineExpenseCounter += billItem.expenseLineRetList.Count
                ' Counts only the bill's direct item lines. Item lines nested inside group lines
                ' are not included.
                lineItemCounter += billItem.itemLineRetList.Count
                ' Adds the number of group lines only, not the item lines inside each group.
                lineGroupCounter += billItem.itemGroupLineRetList.Count

            Catch ex As Exception
                ' commandText holds whatever had been built when the exception was thrown, so the
                ' logged text may be partial. For example, it is "UPDATE bill Set TimeCreated
                ' =@TimeCreated" if TimeModified failed to parse. If the count query itself
                ' failed, commandText holds the previous bill's statement.
                glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & billItem.TxnID & ". " & commandText & " " & ex.Message, gMyName, False)
                ' NewError records the failure against TableNameQB with the bill's TxnID. The loop
                ' then continues with the next bill.
                NewError(TableNameQB, "Populating Sql Server db", ex.Message, billItem.TxnID)
            End Try

        Next

        ' Each child table is a separate pass over all bills, so every linked transaction is
        ' written before any expense line. Child rows are written for every bill in the list,
        ' including one whose header write failed above.
        If gSupportSubTablesPopulate Then
            ' First of four passes. Each pass walks the whole bill list again, so a cancel between
            ' passes leaves the earlier tables refreshed and the later ones untouched.
            For Each billItem As Bill In _billList
                ' A bill with no linked transactions is skipped before the delete, so any rows
                ' already stored for it stay in linkedtxnret.
                If billItem.linkedTxnList.Count > 0 Then

                    ' Cancel is checked once per bill that has child rows, not once per line.
                    ' Lines already inserted for earlier bills stay in the table.
                    If gCancel Then
                        ' Raised once, just before returning. Linked transactions already inserted
                        ' for earlier bills stay in the table.
                        RaiseEvent CancelEvent()
                        ' Ends the method, so the expense, item and group passes do not run
                        ' either.
                        Exit Sub
                    End If

                    'first delete sub table records as Qbase does not use a key field
                    DeleteChildRecordFromDB("linkedtxnret", billItem.TxnID)

                    ' The delete above and the inserts below are separate statements. A line that
                    ' then fails to insert is logged and is missing from the table after the
                    ' delete.
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' Raised once per bill that has linked transactions, not once for the whole
                    ' pass.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' Numbering restarts at 1 for each bill.
                    Dim lineNumber As Long = 0
                    ' Each linked transaction becomes one INSERT into linkedtxnret. Nothing here
                    ' checks for duplicates, so the delete above is what keeps a rerun from
                    ' doubling the rows.
                    For Each linkedTxnItem As LinkedTxn In billItem.linkedTxnList
                        ' The delete sits outside this Try, so this Catch handles only errors from
                        ' building and running this line's INSERT.
                        Try

                            ' Incremented before the insert is built, so a line that fails still
                            ' advances progress.
                            lineNumber += 1
                            ' Example: two bills with 2 and 5 linked transactions give lineCounter
                            ' 7. The events are (1,7), (2,7), then (1,7) through (5,7). The first
                            ' number restarts with each bill while the second stays the grand
                            ' total.
                            RaiseEvent ChildRecordEvent(lineNumber, lineCounter)


                            ' Cleared for each line because these shared variables still hold the
                            ' previous statement.
                            columnText = ""
                            valuesText = ""
                            ' Each linked transaction gets its own INSERT statement and its own
                            ' SqlCommand.
                            commandText = "INSERT INTO linkedtxnret ( "
                            'Instantiate SqlCommand object
                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnID is the only fragment without a leading comma, as in the
                                ' header INSERT, so it must stay first.
                                If linkedTxnItem.TxnID <> "" Then
                                    ' This is the linked transaction's own TxnID, and it is the ID
                                    ' logged if this line fails.
                                    .Parameters.AddWithValue("@TxnID", linkedTxnItem.TxnID)
                                    columnText &= "TxnID"
                                    valuesText &= "@TxnID"
                                End If
                                If linkedTxnItem.TxnType <> "" Then
                                    ' TxnType is bound as text without checking.
                                    .Parameters.AddWithValue("@TxnType", linkedTxnItem.TxnType)
                                    columnText &= ",TxnType"
                                    valuesText &= ",@TxnType"
                                End If
                                If linkedTxnItem.TxnDate <> "" Then
                                    ' Parsed with the current culture. A bad date throws and skips
                                    ' only this linked line.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxnItem.TxnDate))
                                    columnText &= ",TxnDate"
                                    valuesText &= ",@TxnDate"
                                End If
                                If linkedTxnItem.RefNumber <> "" Then
                                    ' RefNumber is bound as text and added only when present.
                                    .Parameters.AddWithValue("@RefNumber", linkedTxnItem.RefNumber)
                                    columnText &= ",RefNumber"
                                    valuesText &= ",@RefNumber"
                                End If
                                If linkedTxnItem.LinkType <> "" Then
                                    ' LinkType is bound as text without checking.
                                    .Parameters.AddWithValue("@LinkType", linkedTxnItem.LinkType)
                                    columnText &= ",LinkType"
                                    valuesText &= ",@LinkType"
                                End If
                                If linkedTxnItem.Amount <> "" Then
                                    ' Parsed like the header amounts. Group separators are allowed
                                    ' and exponent forms throw.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxnItem.Amount))
                                    columnText &= ",Amount"
                                    valuesText &= ",@Amount"
                                End If
                                If linkedTxnItem.PARENT_IDKEY <> "" Then
                                    ' The value comes from the linked transaction object, not from
                                    ' billItem.TxnID, so this code writes whatever PARENT_IDKEY
                                    ' the line carries.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxnItem.PARENT_IDKEY)
                                    columnText &= ",PARENT_IDKEY"
                                    valuesText &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks SeqNum as absent, and the column is then left out. The
                                ' value is sent as a string, which SQL Server converts to the
                                ' column's type.
                                If linkedTxnItem.SeqNum <> -1 Then
                                    ' Example: SeqNum 3 is sent as the text "3". A SeqNum of 0 is
                                    ' still written; only -1 is left out.
                                    .Parameters.AddWithValue("@SeqNum", linkedTxnItem.SeqNum.ToString)
                                    columnText &= ",SeqNum"
                                    valuesText &= ",@SeqNum"
                                End If


                                '  Complete the instantiation of the SqlCommand object 
                                ' and execute the query
                                commandText += columnText & " ) VALUES ( " & valuesText & " )"
                                ' Every child INSERT runs on the same open connection as the
                                ' header statements.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = commandText

                            End With

                            ' Each INSERT commits on its own. A later failure in the same bill
                            ' does not undo this row.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Each line has its own Try. A failing line is logged with its own
                            ' TxnID, and the remaining lines of the same bill are still inserted.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & linkedTxnItem.TxnID & ". " & commandText & " " & ex.Message, gMyName, False)
                            ' Recorded under the table name "LinkedTxn" with the line's own TxnID,
                            ' not the bill's.
                            NewError("LinkedTxn", "Populating Sql Server db", ex.Message, linkedTxnItem.TxnID)
                        End Try

                    Next

                    ' An empty name tells listeners that this child table is finished for the
                    ' current bill.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

            ' Second pass. It starts only after every bill's linked transactions have been
            ' handled.
            For Each billItem As Bill In _billList
                ' As with linked transactions, a bill with no expense lines is skipped before the
                ' delete, so its stored expense lines are kept.
                If billItem.expenseLineRetList.Count > 0 Then

                    ' Cancel is checked once per bill that has expense lines. Expense lines
                    ' already written for earlier bills stay.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Ends the method, so the item and group passes do not run.
                        Exit Sub
                    End If

                    'first delete sub table records as Qbase does not use a key field
                    DeleteChildRecordFromDB("expenselineret", billItem.TxnID)

                    ' Tells listeners which child table is being written before any of its rows
                    ' are sent.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' Numbering restarts at 1 for each bill.
                    Dim lineNumber As Long = 0
                    ' Each expense line becomes one INSERT into expenselineret, in list order.
                    For Each expenseLine As ExpenseLineRet In billItem.expenseLineRetList
                        ' A failing expense line is caught here, and the loop moves on to the next
                        ' line of the same bill.
                        Try

                            lineNumber += 1
                            ' Example: with lineExpenseCounter 5 from bills of 4 and 1 lines, the
                            ' events are (1,5) to (4,5), then (1,5).
                            RaiseEvent ChildRecordEvent(lineNumber, lineExpenseCounter)


                            columnText = ""
                            valuesText = ""
                            ' Fresh prefix for this line's INSERT. The shared variables were reset
                            ' just above.
                            commandText = "INSERT INTO expenselineret ( "
                            'Instantiate SqlCommand object
                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only fragment without a leading comma, so it
                                ' must stay first in both lists.
                                If expenseLine.TxnLineID <> "" Then
                                    ' TxnLineID identifies the expense line itself and is the ID
                                    ' used in the error log.
                                    .Parameters.AddWithValue("@TxnLineID", expenseLine.TxnLineID)
                                    columnText &= "TxnLineID"
                                    valuesText &= "@TxnLineID"
                                End If
                                If expenseLine.AccountRef_ListID <> "" Then
                                    ' The AccountRef pair is optional. Each half is added only
                                    ' when it has text.
                                    .Parameters.AddWithValue("@AccountRef_ListID", expenseLine.AccountRef_ListID)
                                    columnText &= ",AccountRef_ListID"
                                    valuesText &= ",@AccountRef_ListID"
                                End If
                                If expenseLine.AccountRef_FullName <> "" Then
                                    ' Bound as text and added only when present.
                                    .Parameters.AddWithValue("@AccountRef_FullName", expenseLine.AccountRef_FullName)
                                    columnText &= ",AccountRef_FullName"
                                    valuesText &= ",@AccountRef_FullName"
                                End If
                                If expenseLine.Amount <> "" Then
                                    ' Parsed with the current culture. A value that does not parse
                                    ' throws, and only this line is skipped.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(expenseLine.Amount))
                                    ' Amount is left out when empty, so the column takes its table
                                    ' default.
                                    columnText &= ",Amount"
                                    valuesText &= ",@Amount"
                                End If
                                If expenseLine.Memo <> "" Then
                                    ' The column is bracketed and the parameter is renamed, as in
                                    ' the header INSERT. Only the parameter name and the name in
                                    ' valuesText have to agree.
                                    .Parameters.AddWithValue("@FooMemo", expenseLine.Memo)
                                    columnText &= ",[Memo]"
                                    valuesText &= ",@FooMemo"
                                End If

                                If expenseLine.CustomerRef_ListID <> "" Then
                                    ' The CustomerRef pair is optional. Each half is added only
                                    ' when it has text.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", expenseLine.CustomerRef_ListID)
                                    columnText &= ",CustomerRef_ListID"
                                    valuesText &= ",@CustomerRef_ListID"
                                End If
                                If expenseLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", expenseLine.CustomerRef_FullName)
                                    columnText &= ",CustomerRef_FullName"
                                    valuesText &= ",@CustomerRef_FullName"
                                End If
                                If expenseLine.ClassRef_ListID <> "" Then
                                    ' The ClassRef pair is optional, like the other reference
                                    ' pairs on this line.
                                    .Parameters.AddWithValue("@ClassRef_ListID", expenseLine.ClassRef_ListID)
                                    columnText &= ",ClassRef_ListID"
                                    valuesText &= ",@ClassRef_ListID"
                                End If
                                If expenseLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", expenseLine.ClassRef_FullName)
                                    columnText &= ",ClassRef_FullName"
                                    valuesText &= ",@ClassRef_FullName"
                                End If

                                If expenseLine.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line-level sales tax code is independent of the header's
                                    ' sales tax code.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", expenseLine.SalesTaxCodeRef_ListID)
                                    columnText &= ",SalesTaxCodeRef_ListID"
                                    valuesText &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If expenseLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", expenseLine.SalesTaxCodeRef_FullName)
                                    columnText &= ",SalesTaxCodeRef_FullName"
                                    valuesText &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If expenseLine.BillableStatus <> "" Then
                                    ' BillableStatus is bound as text without checking.
                                    .Parameters.AddWithValue("@BillableStatus", expenseLine.BillableStatus)
                                    columnText &= ",BillableStatus"
                                    valuesText &= ",@BillableStatus"
                                End If
                                If expenseLine.SalesRepRef_ListID <> "" Then
                                    ' The SalesRepRef pair is optional. Each half is added only
                                    ' when it has text.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", expenseLine.SalesRepRef_ListID)
                                    columnText &= ",SalesRepRef_ListID"
                                    valuesText &= ",@SalesRepRef_ListID"
                                End If
                                If expenseLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", expenseLine.SalesRepRef_FullName)
                                    columnText &= ",SalesRepRef_FullName"
                                    valuesText &= ",@SalesRepRef_FullName"
                                End If
                                If expenseLine.CustomField1 <> "" Then
                                    ' CustomField1 through CustomField15 are each added on their
                                    ' own, so any mix of them can appear, in numeric order.
                                    .Parameters.AddWithValue("@CustomField1", expenseLine.CustomField1)
                                    columnText &= ",CustomField1"
                                    valuesText &= ",@CustomField1"
                                End If
                                If expenseLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", expenseLine.CustomField2)
                                    columnText &= ",CustomField2"
                                    valuesText &= ",@CustomField2"
                                End If
                                If expenseLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", expenseLine.CustomField3)
                                    columnText &= ",CustomField3"
                                    valuesText &= ",@CustomField3"
                                End If
                                If expenseLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", expenseLine.CustomField4)
                                    columnText &= ",CustomField4"
                                    valuesText &= ",@CustomField4"
                                End If
                                If expenseLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", expenseLine.CustomField5)
                                    columnText &= ",CustomField5"
                                    valuesText &= ",@CustomField5"
                                End If
                                If expenseLine.CustomField6 <> "" Then
                                    ' Same pattern as the other custom fields: bound as text when
                                    ' present, left out when empty.
                                    .Parameters.AddWithValue("@CustomField6", expenseLine.CustomField6)
                                    columnText &= ",CustomField6"
                                    valuesText &= ",@CustomField6"
                                End If
                                If expenseLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", expenseLine.CustomField7)
                                    columnText &= ",CustomField7"
                                    valuesText &= ",@CustomField7"
                                End If
                                If expenseLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", expenseLine.CustomField8)
                                    columnText &= ",CustomField8"
                                    valuesText &= ",@CustomField8"
                                End If
                                If expenseLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", expenseLine.CustomField9)
                                    columnText &= ",CustomField9"
                                    valuesText &= ",@CustomField9"
                                End If
                                If expenseLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", expenseLine.CustomField10)
                                    columnText &= ",CustomField10"
                                    valuesText &= ",@CustomField10"
                                End If
                                If expenseLine.CustomField11 <> "" Then
                                    ' Same pattern as the other custom fields.
                                    .Parameters.AddWithValue("@CustomField11", expenseLine.CustomField11)
                                    columnText &= ",CustomField11"
                                    valuesText &= ",@CustomField11"
                                End If
                                If expenseLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", expenseLine.CustomField12)
                                    columnText &= ",CustomField12"
                                    valuesText &= ",@CustomField12"
                                End If
                                If expenseLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", expenseLine.CustomField13)
                                    columnText &= ",CustomField13"
                                    valuesText &= ",@CustomField13"
                                End If
                                If expenseLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", expenseLine.CustomField14)
                                    columnText &= ",CustomField14"
                                    valuesText &= ",@CustomField14"
                                End If
                                If expenseLine.CustomField15 <> "" Then
                                    ' CustomField15 is the last custom field. After it come the
                                    ' parent key and the sequence number.
                                    .Parameters.AddWithValue("@CustomField15", expenseLine.CustomField15)
                                    columnText &= ",CustomField15"
                                    valuesText &= ",@CustomField15"
                                End If
                                If expenseLine.PARENT_IDKEY <> "" Then
                                    ' Written only when the line carries a non-empty value.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", expenseLine.PARENT_IDKEY)
                                    columnText &= ",PARENT_IDKEY"
                                    valuesText &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks SeqNum as absent. The value is sent as a string and
                                ' converted by SQL Server.
                                If expenseLine.SeqNum <> -1 Then
                                    ' Example: SeqNum 0 is sent as "0". Only -1 leaves the column
                                    ' out.
                                    .Parameters.AddWithValue("@SeqNum", expenseLine.SeqNum.ToString)
                                    columnText &= ",SeqNum"
                                    valuesText &= ",@SeqNum"
                                End If


                                '  Complete the instantiation of the SqlCommand object 
                                ' and execute the query
                                commandText += columnText & " ) VALUES ( " & valuesText & " )"
                                ' The same shared connection is used for every child INSERT.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = commandText

                            End With

                            ' Commits immediately. If a later line of the same bill fails, the
                            ' earlier lines stay in the table.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' Errors here are logged against the line's TxnLineID, not the bill's
                            ' TxnID.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnLineID:" & expenseLine.TxnLineID & ". " & commandText & " " & ex.Message, gMyName, False)
                            ' Recorded under the table name "ExpenseLineRet" with the line's
                            ' TxnLineID.
                            NewError("ExpenseLineRet", "Populating Sql Server db", ex.Message, expenseLine.TxnLineID)
                        End Try

                    Next

                    ' An empty name ends this child table for the current bill.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

            ' Third pass. It runs after all expense lines for all bills are done.
            For Each billItem As Bill In _billList
                ' A bill with no item lines is skipped before the delete, so any itemlineret rows
                ' already stored for it are kept.
                If billItem.itemLineRetList.Count > 0 Then

                    ' Checked once per bill that has item lines. Lines already written for earlier
                    ' bills stay in the table.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Ends the method, so the group pass does not run, and nested group item
                        ' lines are not rewritten.
                        Exit Sub
                    End If

                    'first delete sub table records as Qbase does not use a key field
                    DeleteChildRecordFromDB("itemlineret", billItem.TxnID)

                    ' Announces the item line table for this bill before any row is sent.
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    ' Numbering restarts at 1 for each bill. Nested group item lines are not
                    ' counted here.
                    Dim lineNumber As Long = 0
                    ' Only the bill's direct item lines are inserted here. Lines nested in groups
                    ' are written by the group pass.
                    For Each itemLine As ItemLineRet In billItem.itemLineRetList
                        ' A failing item line is caught here, and the loop goes on with the next
                        ' line.
                        Try

                            lineNumber += 1
                            ' Reports the line's position within this bill against
                            ' lineItemCounter, the grand total of direct item lines.
                            RaiseEvent ChildRecordEvent(lineNumber, lineItemCounter)


                            columnText = ""
                            valuesText = ""
                            ' Fresh prefix for this item line's INSERT.
                            commandText = "INSERT INTO itemlineret ( "
                            'Instantiate SqlCommand object
                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only fragment without a leading comma, so it
                                ' must stay first.
                                If itemLine.TxnLineID <> "" Then
                                    ' TxnLineID identifies the item line and is the ID used in the
                                    ' error log.
                                    .Parameters.AddWithValue("@TxnLineID", itemLine.TxnLineID)
                                    columnText &= "TxnLineID"
                                    valuesText &= "@TxnLineID"
                                End If
                                If itemLine.ItemRef_ListID <> "" Then
                                    ' The ItemRef pair is optional. Each half is added only when
                                    ' it has text.
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemLine.ItemRef_ListID)
                                    columnText &= ",ItemRef_ListID"
                                    valuesText &= ",@ItemRef_ListID"
                                End If
                                If itemLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemLine.ItemRef_FullName)
                                    columnText &= ",ItemRef_FullName"
                                    valuesText &= ",@ItemRef_FullName"
                                End If
                                If itemLine.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itemLine.SalesRepRef_ListID)
                                    columnText &= ",SalesRepRef_ListID"
                                    valuesText &= ",@SalesRepRef_ListID"
                                End If
                                If itemLine.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itemLine.SalesRepRef_FullName)
                                    columnText &= ",SalesRepRef_FullName"
                                    valuesText &= ",@SalesRepRef_FullName"
                                End If
                                If itemLine.InvSiteRef_ListID <> "" Then
                                    ' The InvSiteRef pair is optional. Each half is added only
                                    ' when it has text.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", itemLine.InvSiteRef_ListID)
                                    columnText &= ",InvSiteRef_ListID"
                                    valuesText &= ",@InvSiteRef_ListID"
                                End If
                                If itemLine.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", itemLine.InvSiteRef_FullName)
                                    columnText &= ",InvSiteRef_FullName"
                                    valuesText &= ",@InvSiteRef_FullName"
                                End If

                                If itemLine.InvSiteLocRef_ListID <> "" Then
                                    ' The InvSiteLocRef pair is optional, like the site pair
                                    ' above.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID)
                                    columnText &= ",InvSiteLocRef_ListID"
                                    valuesText &= ",@InvSiteLocRef_ListID"
                                End If
                                If itemLine.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName)
                                    columnText &= ",InvSiteLocRef_FullName"
                                    valuesText &= ",@InvSiteLocRef_FullName"
                                End If
                                If itemLine.SerialNumber <> "" Then
                                    ' SerialNumber is bound as text and added only when present.
                                    .Parameters.AddWithValue("@SerialNumber", itemLine.SerialNumber)
                                    columnText &= ",SerialNumber"
                                    valuesText &= ",@SerialNumber"
                                End If
                                If itemLine.LotNumber <> "" Then
                                    ' LotNumber is bound as text and added only when present.
                                    .Parameters.AddWithValue("@LotNumber", itemLine.LotNumber)
                                    columnText &= ",LotNumber"
                                    valuesText &= ",@LotNumber"
                                End If
                                If itemLine.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the column must be written as
                                    ' [Desc]. Without the brackets the INSERT does not parse.
                                    .Parameters.AddWithValue("@FooDesc", itemLine.Desc)
                                    columnText &= ",[Desc]"
                                    valuesText &= ",@FooDesc"
                                End If
                                If itemLine.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are parsed with the current
                                    ' culture. One bad value throws and skips only this line.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLine.Quantity))
                                    ' Example: Quantity "2.5" reads as 2.5 where "." is the
                                    ' decimal mark.
                                    columnText &= ",Quantity"
                                    valuesText &= ",@Quantity"
                                End If
                                If itemLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text without checking.
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemLine.UnitOfMeasure)
                                    columnText &= ",UnitOfMeasure"
                                    valuesText &= ",@UnitOfMeasure"
                                End If
                                If itemLine.OverrideUOMSetRef_ListID <> "" Then
                                    ' The OverrideUOMSetRef pair is optional. Each half is added
                                    ' only when it has text.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLine.OverrideUOMSetRef_ListID)
                                    columnText &= ",OverrideUOMSetRef_ListID"
                                    valuesText &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If itemLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLine.OverrideUOMSetRef_FullName)
                                    columnText &= ",OverrideUOMSetRef_FullName"
                                    valuesText &= ",@OverrideUOMSetRef_FullName"
                                End If
                                If itemLine.Cost <> "" Then
                                    ' Cost is parsed with the current culture, like Quantity.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLine.Cost))
                                    columnText &= ",Cost"
                                    valuesText &= ",@Cost"
                                End If
                                If itemLine.Amount <> "" Then
                                    ' The amount is parsed from the source text, not computed from
                                    ' Quantity and Cost.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLine.Amount))
                                    columnText &= ",Amount"
                                    valuesText &= ",@Amount"
                                End If
                                If itemLine.CustomerRef_ListID <> "" Then
                                    ' The CustomerRef pair is optional. Each half is added only
                                    ' when it has text.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itemLine.CustomerRef_ListID)
                                    columnText &= ",CustomerRef_ListID"
                                    valuesText &= ",@CustomerRef_ListID"
                                End If
                                If itemLine.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itemLine.CustomerRef_FullName)
                                    columnText &= ",CustomerRef_FullName"
                                    valuesText &= ",@CustomerRef_FullName"
                                End If
                                If itemLine.ClassRef_ListID <> "" Then
                                    ' The ClassRef pair is optional, like the other reference
                                    ' pairs.
                                    .Parameters.AddWithValue("@ClassRef_ListID", itemLine.ClassRef_ListID)
                                    columnText &= ",ClassRef_ListID"
                                    valuesText &= ",@ClassRef_ListID"
                                End If
                                If itemLine.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itemLine.ClassRef_FullName)
                                    columnText &= ",ClassRef_FullName"
                                    valuesText &= ",@ClassRef_FullName"
                                End If
                                If itemLine.SalesTaxCodeRef_ListID <> "" Then
                                    ' Line-level sales tax code, bound as text.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID)
                                    columnText &= ",SalesTaxCodeRef_ListID"
                                    valuesText &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If itemLine.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName)
                                    columnText &= ",SalesTaxCodeRef_FullName"
                                    valuesText &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If itemLine.BillableStatus <> "" Then
                                    ' BillableStatus is bound as text without checking.
                                    .Parameters.AddWithValue("@BillableStatus", itemLine.BillableStatus)
                                    columnText &= ",BillableStatus"
                                    valuesText &= ",@BillableStatus"
                                End If
                                If itemLine.LinkedTxnID <> "" Then
                                    ' LinkedTxnID and LinkedTxnLineID are added independently, so
                                    ' one can be stored without the other.
                                    .Parameters.AddWithValue("@LinkedTxnID", itemLine.LinkedTxnID)
                                    columnText &= ",LinkedTxnID"
                                    valuesText &= ",@LinkedTxnID"
                                End If
                                If itemLine.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", itemLine.LinkedTxnLineID)
                                    columnText &= ",LinkedTxnLineID"
                                    valuesText &= ",@LinkedTxnLineID"
                                End If
                                If itemLine.CustomField1 <> "" Then
                                    ' CustomField1 through CustomField15 follow the same optional
                                    ' pattern as on expense lines.
                                    .Parameters.AddWithValue("@CustomField1", itemLine.CustomField1)
                                    columnText &= ",CustomField1"
                                    valuesText &= ",@CustomField1"
                                End If
                                If itemLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemLine.CustomField2)
                                    columnText &= ",CustomField2"
                                    valuesText &= ",@CustomField2"
                                End If
                                If itemLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemLine.CustomField3)
                                    columnText &= ",CustomField3"
                                    valuesText &= ",@CustomField3"
                                End If
                                If itemLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemLine.CustomField4)
                                    columnText &= ",CustomField4"
                                    valuesText &= ",@CustomField4"
                                End If
                                If itemLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemLine.CustomField5)
                                    columnText &= ",CustomField5"
                                    valuesText &= ",@CustomField5"
                                End If
                                If itemLine.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itemLine.CustomField6)
                                    columnText &= ",CustomField6"
                                    valuesText &= ",@CustomField6"
                                End If
                                If itemLine.CustomField7 <> "" Then
                                    ' Same pattern as the other custom fields.
                                    .Parameters.AddWithValue("@CustomField7", itemLine.CustomField7)
                                    columnText &= ",CustomField7"
                                    valuesText &= ",@CustomField7"
                                End If
                                If itemLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemLine.CustomField8)
                                    columnText &= ",CustomField8"
                                    valuesText &= ",@CustomField8"
                                End If
                                If itemLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemLine.CustomField9)
                                    columnText &= ",CustomField9"
                                    valuesText &= ",@CustomField9"
                                End If
                                If itemLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemLine.CustomField10)
                                    columnText &= ",CustomField10"
                                    valuesText &= ",@CustomField10"
                                End If
                                If itemLine.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itemLine.CustomField11)
                                    columnText &= ",CustomField11"
                                    valuesText &= ",@CustomField11"
                                End If
                                If itemLine.CustomField12 <> "" Then
                                    ' Same pattern as the other custom fields.
                                    .Parameters.AddWithValue("@CustomField12", itemLine.CustomField12)
                                    columnText &= ",CustomField12"
                                    valuesText &= ",@CustomField12"
                                End If
                                If itemLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemLine.CustomField13)
                                    columnText &= ",CustomField13"
                                    valuesText &= ",@CustomField13"
                                End If
                                If itemLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemLine.CustomField14)
                                    columnText &= ",CustomField14"
                                    valuesText &= ",@CustomField14"
                                End If
                                If itemLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemLine.CustomField15)
                                    columnText &= ",CustomField15"
                                    valuesText &= ",@CustomField15"
                                End If
                                If itemLine.PARENT_IDKEY <> "" Then
                                    ' Written only when the line carries a non-empty value.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemLine.PARENT_IDKEY)
                                    columnText &= ",PARENT_IDKEY"
                                    valuesText &= ",@PARENT_IDKEY"
                                End If
                                If itemLine.GroupPARENT_IDKEY <> "" Then
                                    ' In this pass the value is written as the item line carries
                                    ' it. Direct item lines usually have it empty, in which case
                                    ' the column is left out.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY)
                                    columnText &= ",GroupPARENT_IDKEY"
                                    valuesText &= ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks SeqNum as absent. The value is sent as a string and
                                ' converted by SQL Server.
                                If itemLine.SeqNum <> -1 Then
                                    ' Example: SeqNum 12 is sent as "12" and converted by SQL
                                    ' Server.
                                    .Parameters.AddWithValue("@SeqNum", itemLine.SeqNum.ToString)
                                    columnText &= ",SeqNum"
                                    valuesText &= ",@SeqNum"
                                End If


                                '  Complete the instantiation of the SqlCommand object 
                                ' and execute the query
                                commandText += columnText & " ) VALUES ( " & valuesText & " )"
                                ' Uses the same open connection as every other statement in this
                                ' method.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = commandText

                            End With

                            ' Commits on its own. An error in a later line does not undo it.
                            commandSQL.ExecuteNonQuery()
                        Catch ex As Exception
                            ' A failing item line is logged with its own TxnLineID, and the rest
                            ' of the bill's lines are still inserted.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnLineID:" & itemLine.TxnLineID & ". " & commandText & " " & ex.Message, gMyName, False)
                            ' Recorded under the table name "ItemLineRet" with the line's
                            ' TxnLineID.
                            NewError("ItemLineRet", "Populating Sql Server db", ex.Message, itemLine.TxnLineID)
                        End Try

                    Next

                    ' Signals that this bill's item lines are done, including any that failed and
                    ' were logged.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

            ' This pass runs after the plain item line pass. So the bill-level delete of
            ' itemlineret rows has already run before the nested group item lines are written
            ' here.
            For Each billItem As Bill In _billList
                ' A bill with no item group lines is skipped before the delete, so its stored
                ' group rows and their nested item lines are kept.
                If billItem.itemGroupLineRetList.Count > 0 Then

                    ' Checked once per bill that has group lines. Groups already written for
                    ' earlier bills stay.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Ends the method. This is the last pass, so only the remaining bills'
                        ' groups are left unwritten.
                        Exit Sub
                    End If

                    'first delete sub table records as Qbase does not use a key field
                    DeleteChildRecordFromDB("itemgrouplineret", billItem.TxnID)

                    ' Announces the group table for this bill before any group row is sent.
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    ' Numbering restarts at 1 for each bill and counts group lines only.
                    Dim lineNumber As Long = 0
                    ' Each group line gets one INSERT into itemgrouplineret, followed by its
                    ' nested item lines.
                    For Each itemGroupLine As ItemGroupLineRet In billItem.itemGroupLineRetList
                        ' This Try covers the group INSERT, the nested delete and every nested
                        ' INSERT, so one failure ends all of that work for this group only.
                        Try

                            lineNumber += 1
                            ' Reports the group's position within this bill against
                            ' lineGroupCounter. Nested lines add nothing to either number.
                            RaiseEvent ChildRecordEvent(lineNumber, lineGroupCounter)


                            columnText = ""
                            valuesText = ""
                            ' Fresh prefix for the group row's INSERT.
                            commandText = "INSERT INTO itemgrouplineret ( "
                            'Instantiate SqlCommand object
                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only fragment without a leading comma, so it
                                ' must stay first.
                                If itemGroupLine.TxnLineID <> "" Then
                                    ' The group's TxnLineID is also passed to the nested delete
                                    ' below, and it is logged for any failure inside this Try.
                                    .Parameters.AddWithValue("@TxnLineID", itemGroupLine.TxnLineID)
                                    columnText &= "TxnLineID"
                                    valuesText &= "@TxnLineID"
                                End If
                                If itemGroupLine.ItemRef_ListID <> "" Then
                                    ' The ItemRef pair is optional. Each half is added only when
                                    ' it has text.
                                    .Parameters.AddWithValue("@ItemRef_ListID", itemGroupLine.ItemRef_ListID)
                                    columnText &= ",ItemRef_ListID"
                                    valuesText &= ",@ItemRef_ListID"
                                End If
                                If itemGroupLine.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itemGroupLine.ItemRef_FullName)
                                    columnText &= ",ItemRef_FullName"
                                    valuesText &= ",@ItemRef_FullName"
                                End If
                                If itemGroupLine.ItemGroupRef_ListID <> "" Then
                                    ' The ItemGroupRef pair is optional. Each half is added only
                                    ' when it has text.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", itemGroupLine.ItemGroupRef_ListID)
                                    columnText &= ",ItemGroupRef_ListID"
                                    valuesText &= ",@ItemGroupRef_ListID"
                                End If
                                If itemGroupLine.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", itemGroupLine.ItemGroupRef_FullName)
                                    columnText &= ",ItemGroupRef_FullName"
                                    valuesText &= ",@ItemGroupRef_FullName"
                                End If
                                If itemGroupLine.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the bracketed [Desc] is needed
                                    ' here too.
                                    .Parameters.AddWithValue("@FooDesc", itemGroupLine.Desc)
                                    columnText &= ",[Desc]"
                                    valuesText &= ",@FooDesc"
                                End If
                                If itemGroupLine.Quantity <> "" Then
                                    ' Parsed with the current culture. A bad Quantity throws
                                    ' before the group row is written.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemGroupLine.Quantity))
                                    columnText &= ",Quantity"
                                    valuesText &= ",@Quantity"
                                End If
                                If itemGroupLine.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text without checking.
                                    .Parameters.AddWithValue("@UnitOfMeasure", itemGroupLine.UnitOfMeasure)
                                    columnText &= ",UnitOfMeasure"
                                    valuesText &= ",@UnitOfMeasure"
                                End If
                                If itemGroupLine.OverrideUOMSetRef_ListID <> "" Then
                                    ' The OverrideUOMSetRef pair is optional, as on item lines.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemGroupLine.OverrideUOMSetRef_ListID)
                                    columnText &= ",OverrideUOMSetRef_ListID"
                                    valuesText &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If itemGroupLine.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemGroupLine.OverrideUOMSetRef_FullName)
                                    columnText &= ",OverrideUOMSetRef_FullName"
                                    valuesText &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Parsed with the current culture. A value that does not parse
                                ' throws before the group row is written, so its nested item lines
                                ' are left as they are.
                                If itemGroupLine.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itemGroupLine.TotalAmount))
                                    columnText &= ",TotalAmount"
                                    valuesText &= ",@TotalAmount"
                                End If
                                If itemGroupLine.CustomField1 <> "" Then
                                    ' CustomField1 through CustomField15 follow the same optional
                                    ' pattern as on item lines.
                                    .Parameters.AddWithValue("@CustomField1", itemGroupLine.CustomField1)
                                    columnText &= ",CustomField1"
                                    valuesText &= ",@CustomField1"
                                End If
                                If itemGroupLine.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itemGroupLine.CustomField2)
                                    columnText &= ",CustomField2"
                                    valuesText &= ",@CustomField2"
                                End If
                                If itemGroupLine.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itemGroupLine.CustomField3)
                                    columnText &= ",CustomField3"
                                    valuesText &= ",@CustomField3"
                                End If
                                If itemGroupLine.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itemGroupLine.CustomField4)
                                    columnText &= ",CustomField4"
                                    valuesText &= ",@CustomField4"
                                End If
                                If itemGroupLine.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itemGroupLine.CustomField5)
                                    columnText &= ",CustomField5"
                                    valuesText &= ",@CustomField5"
                                End If
                                If itemGroupLine.CustomField6 <> "" Then
                                    ' Same pattern as the other custom fields.
                                    .Parameters.AddWithValue("@CustomField6", itemGroupLine.CustomField6)
                                    columnText &= ",CustomField6"
                                    valuesText &= ",@CustomField6"
                                End If
                                If itemGroupLine.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itemGroupLine.CustomField7)
                                    columnText &= ",CustomField7"
                                    valuesText &= ",@CustomField7"
                                End If
                                If itemGroupLine.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itemGroupLine.CustomField8)
                                    columnText &= ",CustomField8"
                                    valuesText &= ",@CustomField8"
                                End If
                                If itemGroupLine.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itemGroupLine.CustomField9)
                                    columnText &= ",CustomField9"
                                    valuesText &= ",@CustomField9"
                                End If
                                If itemGroupLine.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itemGroupLine.CustomField10)
                                    columnText &= ",CustomField10"
                                    valuesText &= ",@CustomField10"
                                End If
                                If itemGroupLine.CustomField11 <> "" Then
                                    ' Same pattern as the other custom fields.
                                    .Parameters.AddWithValue("@CustomField11", itemGroupLine.CustomField11)
                                    columnText &= ",CustomField11"
                                    valuesText &= ",@CustomField11"
                                End If
                                If itemGroupLine.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itemGroupLine.CustomField12)
                                    columnText &= ",CustomField12"
                                    valuesText &= ",@CustomField12"
                                End If
                                If itemGroupLine.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itemGroupLine.CustomField13)
                                    columnText &= ",CustomField13"
                                    valuesText &= ",@CustomField13"
                                End If
                                If itemGroupLine.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itemGroupLine.CustomField14)
                                    columnText &= ",CustomField14"
                                    valuesText &= ",@CustomField14"
                                End If
                                If itemGroupLine.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itemGroupLine.CustomField15)
                                    columnText &= ",CustomField15"
                                    valuesText &= ",@CustomField15"
                                End If
                                If itemGroupLine.PARENT_IDKEY <> "" Then
                                    ' Written only when the group line carries a non-empty value.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itemGroupLine.PARENT_IDKEY)
                                    columnText &= ",PARENT_IDKEY"
                                    valuesText &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks SeqNum as absent. The value is sent as a string and
                                ' converted by SQL Server.
                                If itemGroupLine.SeqNum <> -1 Then
                                    ' Example: SeqNum 1 is sent as "1". Only -1 leaves the column
                                    ' out.
                                    .Parameters.AddWithValue("@SeqNum", itemGroupLine.SeqNum.ToString)
                                    columnText &= ",SeqNum"
                                    valuesText &= ",@SeqNum"
                                End If


                                '  Complete the instantiation of the SqlCommand object 
                                ' and execute the query
                                commandText += columnText & " ) VALUES ( " & valuesText & " )"
                                ' The group INSERT uses the same shared connection.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                ' The text is complete once all optional group columns are
                                ' appended.
                                .CommandText = commandText

                            End With

                            ' Once the group row is in, its nested item lines are replaced. The
                            ' itemlineret rows are deleted by the group line's TxnLineID, not by
                            ' the bill's TxnID, and then each nested line is inserted. If the
                            ' group insert throws, control goes straight to the Catch, and the
                            ' nested lines are neither deleted nor written.
                            commandSQL.ExecuteNonQuery()
                            'first delete sub table records as Qbase does not use a key field
                            DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)
                            ' The nested item lines run inside the group line's Try. The first
                            ' nested line that throws ends the loop for the rest of this group's
                            ' nested lines. The error is logged under the group's TxnLineID and
                            ' the "ItemGroupLine" table name. No ChildRecordEvent is raised for
                            ' nested lines, so progress counts group lines only.
                            For Each itemLine As ItemLineRet In itemGroupLine.itemLineRetList
                                ' Cleared for each nested line because the same shared variables
                                ' held the group INSERT a moment ago.
                                columnText = ""
                                ' Reset for each nested line so that this INSERT does not inherit
                                ' the previous line's columns.
                                valuesText = ""
                                ' Nested item lines go into the same itemlineret table as the
                                ' direct item lines written in the pass before.
                                commandText = "INSERT INTO itemlineret ( "
                                'Instantiate SqlCommand object
                                commandSQL = New SqlCommand

                                With commandSQL
                                    .Parameters.Clear()

                                    ' TxnLineID is the only fragment without a leading comma, so
                                    ' it must stay first.
                                    If itemLine.TxnLineID <> "" Then
                                        ' The nested line's own TxnLineID is stored here, but a
                                        ' failure is logged under the group's TxnLineID.
                                        .Parameters.AddWithValue("@TxnLineID", itemLine.TxnLineID)
                                        columnText &= "TxnLineID"
                                        valuesText &= "@TxnLineID"
                                    End If
                                    If itemLine.ItemRef_ListID <> "" Then
                                        ' The ItemRef pair is optional, as on direct item lines.
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLine.ItemRef_ListID)
                                        columnText &= ",ItemRef_ListID"
                                        valuesText &= ",@ItemRef_ListID"
                                    End If
                                    If itemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLine.ItemRef_FullName)
                                        columnText &= ",ItemRef_FullName"
                                        valuesText &= ",@ItemRef_FullName"
                                    End If
                                    If itemLine.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLine.SalesRepRef_ListID)
                                        columnText &= ",SalesRepRef_ListID"
                                        valuesText &= ",@SalesRepRef_ListID"
                                    End If
                                    If itemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLine.SalesRepRef_FullName)
                                        columnText &= ",SalesRepRef_FullName"
                                        valuesText &= ",@SalesRepRef_FullName"
                                    End If
                                    If itemLine.InvSiteRef_ListID <> "" Then
                                        ' The InvSiteRef pair is optional. Each half is added only
                                        ' when it has text.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLine.InvSiteRef_ListID)
                                        columnText &= ",InvSiteRef_ListID"
                                        valuesText &= ",@InvSiteRef_ListID"
                                    End If
                                    If itemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLine.InvSiteRef_FullName)
                                        columnText &= ",InvSiteRef_FullName"
                                        valuesText &= ",@InvSiteRef_FullName"
                                    End If

                                    If itemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLine.InvSiteLocRef_ListID)
                                        columnText &= ",InvSiteLocRef_ListID"
                                        valuesText &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If itemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLine.InvSiteLocRef_FullName)
                                        columnText &= ",InvSiteLocRef_FullName"
                                        valuesText &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If itemLine.SerialNumber <> "" Then
                                        ' SerialNumber is bound as text and added only when
                                        ' present.
                                        .Parameters.AddWithValue("@SerialNumber", itemLine.SerialNumber)
                                        columnText &= ",SerialNumber"
                                        valuesText &= ",@SerialNumber"
                                    End If
                                    If itemLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLine.LotNumber)
                                        columnText &= ",LotNumber"
                                        valuesText &= ",@LotNumber"
                                    End If
                                    ' The bracketed [Desc] is needed here as in every item line
                                    ' INSERT, because DESC is a T-SQL keyword.
                                    If itemLine.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", itemLine.Desc)
                                        columnText &= ",[Desc]"
                                        valuesText &= ",@FooDesc"
                                    End If
                                    If itemLine.Quantity <> "" Then
                                        ' Parsed with the current culture. A bad value ends this
                                        ' group's nested loop.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLine.Quantity))
                                        columnText &= ",Quantity"
                                        valuesText &= ",@Quantity"
                                    End If
                                    If itemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLine.UnitOfMeasure)
                                        columnText &= ",UnitOfMeasure"
                                        valuesText &= ",@UnitOfMeasure"
                                    End If
                                    If itemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLine.OverrideUOMSetRef_ListID)
                                        columnText &= ",OverrideUOMSetRef_ListID"
                                        valuesText &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If itemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLine.OverrideUOMSetRef_FullName)
                                        columnText &= ",OverrideUOMSetRef_FullName"
                                        valuesText &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If itemLine.Cost <> "" Then
                                        ' Cost is parsed like Quantity, with the current culture.
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLine.Cost))
                                        columnText &= ",Cost"
                                        valuesText &= ",@Cost"
                                    End If
                                    If itemLine.Amount <> "" Then
                                        ' Amount is parsed from text like Cost.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLine.Amount))
                                        columnText &= ",Amount"
                                        valuesText &= ",@Amount"
                                    End If
                                    If itemLine.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLine.CustomerRef_ListID)
                                        columnText &= ",CustomerRef_ListID"
                                        valuesText &= ",@CustomerRef_ListID"
                                    End If
                                    If itemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLine.CustomerRef_FullName)
                                        columnText &= ",CustomerRef_FullName"
                                        valuesText &= ",@CustomerRef_FullName"
                                    End If
                                    If itemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLine.ClassRef_ListID)
                                        columnText &= ",ClassRef_ListID"
                                        valuesText &= ",@ClassRef_ListID"
                                    End If
                                    If itemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLine.ClassRef_FullName)
                                        columnText &= ",ClassRef_FullName"
                                        valuesText &= ",@ClassRef_FullName"
                                    End If
                                    If itemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLine.SalesTaxCodeRef_ListID)
                                        columnText &= ",SalesTaxCodeRef_ListID"
                                        valuesText &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If itemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLine.SalesTaxCodeRef_FullName)
                                        columnText &= ",SalesTaxCodeRef_FullName"
                                        valuesText &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If itemLine.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLine.BillableStatus)
                                        columnText &= ",BillableStatus"
                                        valuesText &= ",@BillableStatus"
                                    End If
                                    If itemLine.LinkedTxnID <> "" Then
                                        ' LinkedTxnID is bound as text and added only when
                                        ' present.
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLine.LinkedTxnID)
                                        columnText &= ",LinkedTxnID"
                                        valuesText &= ",@LinkedTxnID"
                                    End If
                                    If itemLine.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLine.LinkedTxnLineID)
                                        columnText &= ",LinkedTxnLineID"
                                        valuesText &= ",@LinkedTxnLineID"
                                    End If
                                    If itemLine.CustomField1 <> "" Then
                                        ' Custom fields follow the same optional pattern as on
                                        ' direct item lines.
                                        .Parameters.AddWithValue("@CustomField1", itemLine.CustomField1)
                                        columnText &= ",CustomField1"
                                        valuesText &= ",@CustomField1"
                                    End If
                                    If itemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLine.CustomField2)
                                        columnText &= ",CustomField2"
                                        valuesText &= ",@CustomField2"
                                    End If
                                    If itemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLine.CustomField3)
                                        columnText &= ",CustomField3"
                                        valuesText &= ",@CustomField3"
                                    End If
                                    If itemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLine.CustomField4)
                                        columnText &= ",CustomField4"
                                        valuesText &= ",@CustomField4"
                                    End If
                                    If itemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLine.CustomField5)
                                        columnText &= ",CustomField5"
                                        valuesText &= ",@CustomField5"
                                    End If
                                    If itemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLine.CustomField6)
                                        columnText &= ",CustomField6"
                                        valuesText &= ",@CustomField6"
                                    End If
                                    If itemLine.CustomField7 <> "" Then
                                        ' Same pattern as the other custom fields.
                                        .Parameters.AddWithValue("@CustomField7", itemLine.CustomField7)
                                        columnText &= ",CustomField7"
                                        valuesText &= ",@CustomField7"
                                    End If
                                    If itemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLine.CustomField8)
                                        columnText &= ",CustomField8"
                                        valuesText &= ",@CustomField8"
                                    End If
                                    If itemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLine.CustomField9)
                                        columnText &= ",CustomField9"
                                        valuesText &= ",@CustomField9"
                                    End If
                                    If itemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLine.CustomField10)
                                        columnText &= ",CustomField10"
                                        valuesText &= ",@CustomField10"
                                    End If
                                    If itemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLine.CustomField11)
                                        columnText &= ",CustomField11"
                                        valuesText &= ",@CustomField11"
                                    End If
                                    If itemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLine.CustomField12)
                                        columnText &= ",CustomField12"
                                        valuesText &= ",@CustomField12"
                                    End If
                                    If itemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLine.CustomField13)
                                        columnText &= ",CustomField13"
                                        valuesText &= ",@CustomField13"
                                    End If
                                    If itemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLine.CustomField14)
                                        columnText &= ",CustomField14"
                                        valuesText &= ",@CustomField14"
                                    End If
                                    If itemLine.CustomField15 <> "" Then
                                        ' CustomField15 is the last custom field. The keys and
                                        ' sequence number follow.
                                        .Parameters.AddWithValue("@CustomField15", itemLine.CustomField15)
                                        columnText &= ",CustomField15"
                                        valuesText &= ",@CustomField15"
                                    End If
                                    If itemLine.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLine.PARENT_IDKEY)
                                        columnText &= ",PARENT_IDKEY"
                                        valuesText &= ",@PARENT_IDKEY"
                                    End If
                                    ' Left out when empty, so the column takes its table default.
                                    If itemLine.GroupPARENT_IDKEY <> "" Then
                                        ' Bound as text when present.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLine.GroupPARENT_IDKEY)
                                        columnText &= ",GroupPARENT_IDKEY"
                                        valuesText &= ",@GroupPARENT_IDKEY"
                                    End If
                                    If itemLine.SeqNum <> -1 Then
                                        ' Example: SeqNum 4 is sent as "4". Only -1 leaves the
                                        ' column out.
                                        .Parameters.AddWithValue("@SeqNum", itemLine.SeqNum.ToString)
                                        columnText &= ",SeqNum"
                                        valuesText &= ",@SeqNum"
                                    End If


                                    '  Complete the instantiation of the SqlCommand object 
                                    ' and execute the query
                                    commandText += columnText & " ) VALUES ( " & valuesText & " )"
                                    ' Each nested INSERT uses the same shared connection as the
                                    ' group row.
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    ' The text is complete once every optional nested column is
                                    ' appended.
                                    .CommandText = commandText

                                End With

                                ' An error here ends the nested loop for this group. The group row
                                ' itself is already written and stays.
                                commandSQL.ExecuteNonQuery()
                            Next

                        Catch ex As Exception
                            ' If a nested item line failed, commandText shows that line's
                            ' itemlineret INSERT, but the ID logged is the group line's TxnLineID.
                            glog.LogEntry(gError, "Error Populating Sql Server db. TxnLineID:" & itemGroupLine.TxnLineID & ". " & commandText & " " & ex.Message, gMyName, False)
                            ' Recorded under the table name "ItemGroupLine" with the group's
                            ' TxnLineID, even when a nested line failed.
                            NewError("ItemGroupLine", "Populating Sql Server db", ex.Message, itemGroupLine.TxnLineID)
                        End Try

                    Next

                    ' An empty name ends the group table for the current bill.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

        End If

    End Sub

End Class
