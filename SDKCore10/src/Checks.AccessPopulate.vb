Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports SDKCore10.Enums

Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Checks
    ''' <summary>
    ''' Writes each check in _checkList to the [check] table, updating a row that exists and
    ''' inserting one that does not. When gSupportSubTablesPopulate is set, it then writes the child
    ''' rows of every check into linkedtxnret, expenselineret, itemlineret and itemgrouplineret. All
    ''' checks are written first, then one pass per child table runs across all checks. Each
    ''' statement runs on its own, with no transaction. A failure on one record is logged, passed to
    ''' NewError, and the loop moves on. Rows already written stay in place when a later record
    ''' fails or the run is cancelled.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _checkList As List(Of Check))

        ' Holds only the text of the count query. It is set each time the lookup runs and is read
        ' only by the OleDbCommand constructor there; the UPDATE and INSERT statements are built
        ' in sActionSql instead.
        Dim sSql As String = ""
        ' sActionSql is shared by every statement in the method and reset before each one is
        ' built. Each Catch logs it as it stands when the exception is thrown.
        Dim sActionSql As String = ""
        ' Column list shared by every INSERT in the method: the check insert and all four child
        ' passes. Each builder clears it before adding its first column. Without that reset, the
        ' second row's INSERT would repeat the first row's column names ahead of its own.
        Dim sFieldList As String = ""
        ' Placeholder list paired with sFieldList. The two are appended together, field for field,
        ' so the nth column name always lines up with the nth placeholder and with the nth
        ' parameter added to the command.
        Dim sValueList As String = ""
        ' recordCount is declared outside the loop and is only reassigned when the lookup below
        ' runs. The lookup condition reads only flags this method never changes, so either every
        ' check is looked up or none is. When none is, recordCount stays 0 and every check goes to
        ' the INSERT branch.
        Dim recordCount As Object = 0

        ' Running totals of child rows per kind, summed over the checks whose own row was written.
        ' They are used only as the total argument of ChildRecordEvent.
        Dim totalLinkedRecord As Long = 0
        ' For example, if two checks are written with 3 and 2 expense lines, this ends at 5. The
        ' expense pass then reports 1 of 5, 2 of 5 and 3 of 5 for the first check, then 1 of 5 and
        ' 2 of 5 for the second, because currentRecord restarts for each check while this total
        ' does not.
        Dim totalExpenseLineRetRecord As Long = 0
        ' Counts only the direct item lines of each check. Item lines nested under group lines are
        ' not added here, and the group pass raises no ChildRecordEvent for them, so this total
        ' and the item line pass's progress cover the same rows.
        Dim totalItemLineRetRecord As Long = 0
        ' Counts group rows only, one per entry in itemGroupLineRetList, however many item lines
        ' are nested under each group.
        Dim totalItemGroupLineRetRecord As Long = 0

        'Loop through the objects
        For Each Check In _checkList

            ' One Try covers the status event, the cancel test, the lookup and the write of this
            ' check. An exception from parsing a field, from the database or from an event handler
            ' ends the work on this check at that point. Control then resumes in the Catch, and
            ' the loop takes the next check.
            Try
                ' Raised once per check, before the cancel check, so a status message is sent even
                ' for the check at which the run stops.
                RaiseEvent StatusEvent("Sending to database: Check")


                ' Cancellation is checked once per check, before any database work for it. Checks
                ' already written stay written, and on cancel none of the child passes run.
                If gCancel Then
                    ' Listeners are told of the cancel before the method returns. No RecordEvent
                    ' is sent for the check at which the run stops, because nothing after this
                    ' point in the method runs.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves the method from inside the Try, skipping the rest of the
                    ' list and every child pass. gRowsAdded and gRowsUpdated keep the counts
                    ' reached so far.
                    Exit Sub
                End If

                'Handle record if it already exists in database
                If gSupportUserDataField Or gAppendData = "" Or gTableHasRecords Then

                    ' CHECK is an SQL keyword, so the table name is bracketed here and in the
                    ' UPDATE and INSERT below.
                    sSql = "SELECT COUNT(*) FROM [check] WHERE TxnID = @TxnID"

                    ' commandAccess is a member field, not a local, and each statement in this
                    ' method assigns a new OleDbCommand to it before use. The count query is built
                    ' with its connection in the constructor, while the other statements set
                    ' Connection after their parameters.
                    commandAccess = New OleDbCommand(sSql, oConnAccess)
                    ' A Nothing TxnID is sent as an empty string, so the lookup compares against
                    ' "" instead of binding a missing value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(Check.TxnID, ""))
                    ' The count comes back as an Object and is kept for the branch test below. If
                    ' this call throws, control goes to the Catch before that test runs, so the
                    ' value left over from the previous check is never acted on for this one.
                    recordCount = commandAccess.ExecuteScalar()
                    ' Disposing the command leaves oConnAccess as it is, so the same connection
                    ' serves the UPDATE or INSERT that follows and every later statement in the
                    ' method.
                    commandAccess.Dispose()
                End If

                ' recordCount is an Object holding the scalar returned by COUNT(*), so the
                ' comparison with 0 is resolved at run time. Any count above zero takes the UPDATE
                ' branch, and the UPDATE then applies to every row carrying that TxnID.
                If recordCount > 0 Then
                    'Perform the SQL UPDATE
                    sActionSql = "UPDATE [check] Set "

                    ' The SET clauses and their parameters are appended in the same order, and
                    ' @TxnID is added last because its placeholder comes last, in the WHERE
                    ' clause. OLE DB binds parameters to placeholders by position, not by name. If
                    ' one AddWithValue call moves without its clause, every value after it lands
                    ' in the wrong column, or the statement fails on a type mismatch.
                    commandAccess = New OleDbCommand
                    ' Inside this block, parameters are appended in the order their placeholders
                    ' appear in sActionSql. The text is assigned to the command only at the end of
                    ' the block.
                    With commandAccess
                        ' The command has just been created, so the collection starts empty and
                        ' the first parameter added binds to the first placeholder in the finished
                        ' text.
                        .Parameters.Clear()

                        ' This is the only SET clause without a leading comma, and every clause
                        ' after it begins with one, so this clause stays first. When TimeCreated
                        ' is empty, the leading comma of the next clause is removed before the
                        ' WHERE is appended.
                        If Check.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, the Catch below logs it, and this check
                            ' is not written at all.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Check.TimeCreated))
                            ' For example, with TimeCreated set and TimeModified, EditSequence and
                            ' TxnNumber empty, the next clause added is
                            ' ",AccountRef_ListID=@AccountRef_ListID", because the account clause
                            ' is appended whatever its value. The text then reads "UPDATE [check]
                            ' Set TimeCreated=@TimeCreated,AccountRef_ListID=@AccountRef_ListID"
                            ' at that point.
                            sActionSql = sActionSql & "TimeCreated=@TimeCreated"

                        End If

                        'We may need to populate all fields dated after a specified date
                        'this would be done by user running program with a blank
                        'TxnID parameter and an appropriate value for FromModDate

                        If Check.TimeModified <> "" Then
                            ' As with every <> "" test in this method, a Nothing string compares
                            ' equal to "" in Visual Basic, so a TimeModified of Nothing counts as
                            ' empty. The column is then left out of the SET list and the stored
                            ' TimeModified stays as it was.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Check.TimeModified))
                            ' Every clause from here on starts with a comma. If TimeCreated was
                            ' empty, the text reads "Set ,TimeModified=..." for now, and the
                            ' Replace after the last SET clause removes that comma.
                            sActionSql = sActionSql & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is passed as the text it arrives in, with no parsing, so
                        ' this field cannot raise a format error.
                        If Check.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Check.EditSequence)
                            sActionSql = sActionSql & ",EditSequence=@EditSequence"
                        End If

                        ' TxnNumber is the only field of the check parsed as an integer. The
                        ' parsed Integer is bound, not the text, so "007" is stored as 7.
                        If Check.TxnNumber <> "" Then
                            ' Integer.Parse accepts whole numbers only. "42" gives 42, while
                            ' "42.0" throws FormatException and anything above 2147483647 throws
                            ' OverflowException. Either exception skips this check.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Check.TxnNumber))
                            sActionSql = sActionSql & ",TxnNumber=@TxnNumber"
                        End If
                        ' From here on, text and reference fields are always written. An empty
                        ' value becomes DBNull, so a field emptied at the source is cleared here
                        ' as well. Dates, numbers, flags, the sales tax code, ExternalGUID and
                        ' UserData are written only when non-empty, so an empty value leaves
                        ' whatever is stored in that column unchanged.
                        If Check.AccountRef_ListID <> "" Then
                            ' A non-empty value is bound as the string itself, without trimming or
                            ' parsing.
                            .Parameters.AddWithValue("@AccountRef_ListID", Check.AccountRef_ListID)
                        Else
                            ' DBNull is bound as SQL NULL, which is how an empty source value
                            ' clears the stored one in this UPDATE.
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' This clause is appended outside the If, so it is added in both cases.
                        ' Because several clauses like this are always present, the SET list is
                        ' never empty, even when every conditional field of the check is blank.
                        sActionSql = sActionSql & ",AccountRef_ListID=@AccountRef_ListID"


                        ' The ListID and FullName of the account are tested separately. A source
                        ' with only one of them sets that one and clears the other to null.
                        If Check.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", Check.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",AccountRef_FullName=@AccountRef_FullName"


                        ' The payee ListID follows the same rule as the account pair: always
                        ' written, and null when empty.
                        If Check.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Check.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"


                        ' An empty payee name is written as null even when the payee ListID is
                        ' present, because the two halves never look at each other.
                        If Check.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Check.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"


                        ' RefNumber is text and is cleared to null when empty, unlike TxnNumber,
                        ' which is skipped when empty and keeps its stored value.
                        If Check.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", Check.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",RefNumber=@RefNumber"


                        ' TxnDate is parsed like the time stamps and written only when present, so
                        ' an empty date leaves the stored one in place.
                        If Check.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Check.TxnDate))
                            sActionSql = sActionSql & ",TxnDate=@TxnDate"
                        End If

                        If Check.Amount <> "" Then
                            ' Convert.ToDecimal follows the current culture, so "1234.50" gives
                            ' 1234.50 only where the decimal separator is a period. Amount,
                            ' ExchangeRate and AmountInHomeCurrency are parsed independently, and
                            ' nothing here ties one to the others.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(Check.Amount))
                            sActionSql = sActionSql & ",Amount=@Amount"
                        End If

                        ' The currency pair is always written, so a check without currency data
                        ' clears both stored currency columns to null.
                        If Check.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Check.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",CurrencyRef_ListID=@CurrencyRef_ListID"


                        If Check.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Check.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",CurrencyRef_FullName=@CurrencyRef_FullName"


                        ' ExchangeRate uses the same culture-dependent parse as Amount. A failure
                        ' here skips the whole check, even when Amount parsed without trouble.
                        If Check.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(Check.ExchangeRate))
                            sActionSql = sActionSql & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' Written only when present. An empty AmountInHomeCurrency keeps the
                        ' stored value, even when Amount or ExchangeRate change in the same
                        ' update.
                        If Check.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(Check.AmountInHomeCurrency))
                            sActionSql = sActionSql & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        If Check.Memo <> "" Then
                            ' The parameter name differs from the column name. Only the order of
                            ' parameters matters to OLE DB, so the name itself is never matched
                            ' against the column.
                            .Parameters.AddWithValue("@FooMemo", Check.Memo)
                        Else
                            ' With an empty memo, the clause below is still appended, so the
                            ' stored memo is set to null.
                            .Parameters.AddWithValue("@FooMemo", Convert.DBNull)
                        End If
                        ' Memo is a data type keyword in Access SQL, so the column name must stay
                        ' bracketed.
                        sActionSql = sActionSql & ",[Memo]=@FooMemo"


                        ' Each address line is handled on its own. For example, a source address
                        ' with only Addr1 and Addr2 writes those two and sets Addr3, Addr4 and
                        ' Addr5 to null in the stored row.
                        If Check.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", Check.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Addr1=@Address_Addr1"


                        If Check.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", Check.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Addr2=@Address_Addr2"


                        If Check.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", Check.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Addr3=@Address_Addr3"


                        If Check.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", Check.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Addr4=@Address_Addr4"


                        If Check.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", Check.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Addr5=@Address_Addr5"


                        ' City, state, postal code, country and note follow the same
                        ' always-written rule as the address lines, each bound as DBNull when
                        ' empty.
                        If Check.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", Check.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_City=@Address_City"


                        If Check.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", Check.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_State=@Address_State"


                        If Check.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", Check.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_PostalCode=@Address_PostalCode"


                        If Check.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", Check.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Country=@Address_Country"


                        ' Address_Note is the last of the always-written clauses. Every field
                        ' after it is written only when non-empty.
                        If Check.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", Check.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        sActionSql = sActionSql & ",Address_Note=@Address_Note"


                        If Check.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case, with surrounding whitespace allowed. A value such as
                            ' "1" or "yes" throws FormatException and skips this check.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(Check.IsToBePrinted))
                            sActionSql = sActionSql & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        ' Same parse as IsToBePrinted. An empty value leaves the stored flag
                        ' unchanged rather than setting it to false or null.
                        If Check.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(Check.IsTaxIncluded))
                            sActionSql = sActionSql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' Unlike the account, payee, currency, memo and address fields, the sales
                        ' tax code pair is skipped when empty. A value already stored in the row
                        ' is kept rather than set to null.
                        If Check.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Check.SalesTaxCodeRef_ListID)
                            sActionSql = sActionSql & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If Check.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Check.SalesTaxCodeRef_FullName)
                            sActionSql = sActionSql & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is bound as text with no format check. An empty value keeps
                        ' whatever is stored.
                        If Check.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Check.ExternalGUID)
                            sActionSql = sActionSql & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' UserData is written only when non-empty, so a stored value survives an
                        ' update that carries none.
                        If Check.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Check.UserData)
                            sActionSql = sActionSql & ",UserData=@UserData"
                        End If
                        ' Replace matches only the exact prefix with a comma right after "Set ",
                        ' which arises only when TimeCreated was empty. For example, "UPDATE
                        ' [check] Set ,TimeModified=@TimeModified" becomes "UPDATE [check] Set
                        ' TimeModified=@TimeModified". Only the text changes, because the
                        ' parameter list holds no commas. The pattern must match the opening text
                        ' exactly, so any change to the table name or to the casing of Set there
                        ' must be made here too.
                        sActionSql = sActionSql.Replace("UPDATE [check] Set ,", "UPDATE [check] Set ")

                        ' The WHERE clause and its parameter are appended after every SET clause
                        ' and its parameter, keeping @TxnID last both in the text and in the
                        ' parameter list.
                        If Check.TxnID <> "" Then
                            ' With TxnID empty, neither the parameter nor the WHERE clause is
                            ' added, so the number of parameters still equals the number of
                            ' placeholders.
                            .Parameters.AddWithValue("@TxnID", Check.TxnID)
                            sActionSql = sActionSql & " WHERE TxnID=@TxnID"
                        End If

                        ' Connection, type and text are set after the parameters. The parameters
                        ' only need to be in place, in order, by the time ExecuteNonQuery runs.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only now, after every SET clause and the WHERE
                        ' have been appended, so it holds the complete statement.
                        .CommandText = sActionSql
                    End With
                    'Execute the SQL statement
                    commandAccess.ExecuteNonQuery()
                    ' Disposed right after the statement runs. If ExecuteNonQuery throws, this
                    ' line is skipped and the Catch disposes the command instead.
                    commandAccess.Dispose()
                    ' Counted only after ExecuteNonQuery returns. A failed statement jumps to the
                    ' Catch and leaves both gRowsUpdated and gRowsAdded unchanged.
                    gRowsUpdated += 1

                Else
                    'Perform the SQL insert
                    sFieldList = ""
                    ' Both lists are cleared for each check. Otherwise they would still hold the
                    ' columns of the last child or check insert built before this one.
                    sValueList = ""
                    ' The column list, the value list and the parameters are built in lockstep, in
                    ' the same order. TxnID is the only column without a leading comma, so the
                    ' statement is well formed only when TxnID is present and stays first. A field
                    ' whose value is empty is left out of both lists entirely, so the table
                    ' definition decides what that column holds.
                    sActionSql = "INSERT INTO [check] ( "

                    ' A fresh command for the insert. The lookup command, if one ran, has already
                    ' been disposed.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the first column and carries no leading comma, so every later
                        ' pair relies on this one being present.
                        If Check.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", Check.TxnID)
                            sFieldList = sFieldList & "TxnID"
                            sValueList = sValueList & "@TxnID"
                        End If

                        ' TimeCreated and TimeModified are written on insert only when present.
                        ' With no value, the column gets whatever the table definition supplies.
                        If Check.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(Check.TimeCreated))
                            sFieldList = sFieldList & ",TimeCreated"
                            sValueList = sValueList & ",@TimeCreated"
                        End If

                        If Check.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(Check.TimeModified))
                            sFieldList = sFieldList & ",TimeModified"
                            sValueList = sValueList & ",@TimeModified"
                        End If

                        If Check.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", Check.EditSequence)
                            sFieldList = sFieldList & ",EditSequence"
                            sValueList = sValueList & ",@EditSequence"
                        End If

                        ' A TxnNumber that fails Integer.Parse aborts this insert before it runs.
                        ' No row is added for the check and gRowsAdded is not increased.
                        If Check.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(Check.TxnNumber))
                            sFieldList = sFieldList & ",TxnNumber"
                            sValueList = sValueList & ",@TxnNumber"
                        End If

                        ' Unlike the UPDATE, which binds DBNull for an empty account ListID, the
                        ' INSERT leaves the column out altogether.
                        If Check.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", Check.AccountRef_ListID)
                            sFieldList = sFieldList & ",AccountRef_ListID"
                            sValueList = sValueList & ",@AccountRef_ListID"
                        End If

                        If Check.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", Check.AccountRef_FullName)
                            sFieldList = sFieldList & ",AccountRef_FullName"
                            sValueList = sValueList & ",@AccountRef_FullName"
                        End If

                        If Check.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Check.PayeeEntityRef_ListID)
                            sFieldList = sFieldList & ",PayeeEntityRef_ListID"
                            sValueList = sValueList & ",@PayeeEntityRef_ListID"
                        End If

                        If Check.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Check.PayeeEntityRef_FullName)
                            sFieldList = sFieldList & ",PayeeEntityRef_FullName"
                            sValueList = sValueList & ",@PayeeEntityRef_FullName"
                        End If

                        ' For example, a check inserted with an empty RefNumber gets the column's
                        ' table default, while the same check written later through the UPDATE
                        ' branch has its RefNumber set to null.
                        If Check.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", Check.RefNumber)
                            sFieldList = sFieldList & ",RefNumber"
                            sValueList = sValueList & ",@RefNumber"
                        End If

                        If Check.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(Check.TxnDate))
                            sFieldList = sFieldList & ",TxnDate"
                            sValueList = sValueList & ",@TxnDate"
                        End If

                        ' Amount, ExchangeRate and AmountInHomeCurrency are parsed with the
                        ' current culture, as in the UPDATE branch, and any failure skips this
                        ' insert.
                        If Check.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(Check.Amount))
                            sFieldList = sFieldList & ",Amount"
                            sValueList = sValueList & ",@Amount"
                        End If

                        If Check.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Check.CurrencyRef_ListID)
                            sFieldList = sFieldList & ",CurrencyRef_ListID"
                            sValueList = sValueList & ",@CurrencyRef_ListID"
                        End If

                        If Check.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Check.CurrencyRef_FullName)
                            sFieldList = sFieldList & ",CurrencyRef_FullName"
                            sValueList = sValueList & ",@CurrencyRef_FullName"
                        End If

                        If Check.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(Check.ExchangeRate))
                            sFieldList = sFieldList & ",ExchangeRate"
                            sValueList = sValueList & ",@ExchangeRate"
                        End If

                        If Check.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(Check.AmountInHomeCurrency))
                            sFieldList = sFieldList & ",AmountInHomeCurrency"
                            sValueList = sValueList & ",@AmountInHomeCurrency"
                        End If

                        ' The column name is bracketed and the parameter is named @FooMemo,
                        ' exactly as in the UPDATE, and only its position counts.
                        If Check.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", Check.Memo)
                            sFieldList = sFieldList & ",[Memo]"
                            sValueList = sValueList & ",@FooMemo"
                        End If

                        ' Each address line joins the lists only when non-empty, so an address
                        ' with only Addr1 produces a single address column in the insert.
                        If Check.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", Check.Address_Addr1)
                            sFieldList = sFieldList & ",Address_Addr1"
                            sValueList = sValueList & ",@Address_Addr1"
                        End If

                        If Check.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", Check.Address_Addr2)
                            sFieldList = sFieldList & ",Address_Addr2"
                            sValueList = sValueList & ",@Address_Addr2"
                        End If

                        If Check.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", Check.Address_Addr3)
                            sFieldList = sFieldList & ",Address_Addr3"
                            sValueList = sValueList & ",@Address_Addr3"
                        End If

                        If Check.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", Check.Address_Addr4)
                            sFieldList = sFieldList & ",Address_Addr4"
                            sValueList = sValueList & ",@Address_Addr4"
                        End If

                        If Check.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", Check.Address_Addr5)
                            sFieldList = sFieldList & ",Address_Addr5"
                            sValueList = sValueList & ",@Address_Addr5"
                        End If

                        If Check.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", Check.Address_City)
                            sFieldList = sFieldList & ",Address_City"
                            sValueList = sValueList & ",@Address_City"
                        End If

                        If Check.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", Check.Address_State)
                            sFieldList = sFieldList & ",Address_State"
                            sValueList = sValueList & ",@Address_State"
                        End If

                        If Check.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", Check.Address_PostalCode)
                            sFieldList = sFieldList & ",Address_PostalCode"
                            sValueList = sValueList & ",@Address_PostalCode"
                        End If

                        If Check.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", Check.Address_Country)
                            sFieldList = sFieldList & ",Address_Country"
                            sValueList = sValueList & ",@Address_Country"
                        End If

                        If Check.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", Check.Address_Note)
                            sFieldList = sFieldList & ",Address_Note"
                            sValueList = sValueList & ",@Address_Note"
                        End If

                        ' Flags use the same Convert.ToBoolean rule as in the UPDATE, so "True" or
                        ' "False" in any letter case is accepted.
                        If Check.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(Check.IsToBePrinted))
                            sFieldList = sFieldList & ",IsToBePrinted"
                            sValueList = sValueList & ",@IsToBePrinted"
                        End If

                        If Check.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(Check.IsTaxIncluded))
                            sFieldList = sFieldList & ",IsTaxIncluded"
                            sValueList = sValueList & ",@IsTaxIncluded"
                        End If

                        ' The sales tax code pair, ExternalGUID and UserData are appended last, in
                        ' that order, matching their placeholders in sValueList.
                        If Check.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", Check.SalesTaxCodeRef_ListID)
                            sFieldList = sFieldList & ",SalesTaxCodeRef_ListID"
                            sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                        End If

                        If Check.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", Check.SalesTaxCodeRef_FullName)
                            sFieldList = sFieldList & ",SalesTaxCodeRef_FullName"
                            sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                        End If

                        If Check.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", Check.ExternalGUID)
                            sFieldList = sFieldList & ",ExternalGUID"
                            sValueList = sValueList & ",@ExternalGUID"
                        End If

                        If Check.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", Check.UserData)
                            sFieldList = sFieldList & ",UserData"
                            sValueList = sValueList & ",@UserData"
                        End If

                        ' For example, with only TxnID and Amount set, the text becomes "INSERT
                        ' INTO [check] ( TxnID,Amount ) VALUES ( @TxnID,@Amount )", and the two
                        ' parameters are bound in that same order.
                        sActionSql = sActionSql & sFieldList & " ) VALUES ( " & sValueList & " )"

                        ' As with the UPDATE, the connection and text are attached only after
                        ' every parameter has been added.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sActionSql
                    End With
                    'Execute the SQL statement
                    commandAccess.ExecuteNonQuery()
                    ' Disposed only when the insert succeeds. A failed ExecuteNonQuery goes to the
                    ' Catch, which disposes the command there.
                    commandAccess.Dispose()
                    ' Counted only when the insert succeeded, the same as the update counter
                    ' above.
                    gRowsAdded += 1
                End If

                ' Reports checks written so far, updated plus added, against gtotalRecord. Checks
                ' that failed are not counted, so the final figure can stay below the total.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

                ' These totals grow only for checks whose own row was written without an
                ' exception, because the lines sit after ExecuteNonQuery inside the Try. The child
                ' passes below still walk every check in the list, including those whose row
                ' failed here.
                totalLinkedRecord += Check.linkedTxnList.Count
                ' Each total takes the full list size of this check, even if some of those child
                ' rows later fail to insert. A pass can therefore report a total above the number
                ' of rows it actually writes.
                totalExpenseLineRetRecord += Check.expenseLineRetList.Count
                totalItemLineRetRecord += Check.itemLineRetList.Count
                totalItemGroupLineRetRecord += Check.itemGroupLineRetList.Count

            Catch ex As Exception
                ' The log line carries the check's TxnID and whatever sActionSql holds when the
                ' exception is thrown. NewError records the failure under TableNameQB, and the
                ' loop continues with the next check.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' Concatenation with & turns a Nothing TxnID into an empty string, so the log line
                ' is still built when the check has no TxnID.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & Check.TxnID & ". " & sActionSql & " " & ex.Message, gMyName, False)
                ' TableNameQB is passed as the table name here, while the child passes pass fixed
                ' names such as "LinkedTxn".
                NewError(TableNameQB, "Populating Access", ex.Message, Check.TxnID)
            End Try
        Next

        ' Child rows are written only when gSupportSubTablesPopulate is set. Otherwise only the
        ' [check] table is touched.
        If gSupportSubTablesPopulate Then
            '=========================================================================
            ' Now step through the linkedTxn and insert them into the  database
            For Each Check In _checkList
                ' A check with no linked transactions is skipped entirely, including the
                ' DeleteChildRecordFromDB call, so nothing in linkedtxnret is touched for it.
                ' Cancellation is checked only for checks that have rows of this kind, and never
                ' between their rows.
                If Check.linkedTxnList.Count > 0 Then
                    ' Tested before the delete, so a cancel here leaves this check's stored linked
                    ' rows untouched.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' The cancel comes before ChildTableEvent is raised for this check, so
                        ' listeners are not left holding a table name from this check.
                        Exit Sub
                    End If
                    ' Runs before any linkedtxnret row of this check is inserted and is keyed by
                    ' the check's TxnID, while the rows inserted below carry the linked
                    ' transaction's own TxnID.
                    DeleteChildRecordFromDB("linkedtxnret", Check.TxnID)
                    ' Listeners get the table name after the old rows of this check are removed
                    ' and before any new row is inserted.
                    RaiseEvent ChildTableEvent("LinkedTxn")

                    ' Raised once per check that has linked transactions, not once per row.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' currentRecord restarts at 1 for each check, while the total passed alongside
                    ' it is a figure across checks.
                    Dim currentRecord As Long = 0
                    ' Rows are inserted in list order. SeqNum, where present, comes from each row,
                    ' not from this loop's position.
                    For Each LinkedTxn In Check.linkedTxnList
                        ' Each linked row has its own Try, so a failing row is logged and the loop
                        ' goes on with the next row of the same check.
                        Try
                            ' currentRecord starts at 0 and is increased before the event, so the
                            ' first row is reported as 1.
                            currentRecord += 1
                            ' Raised before the insert, so a row that then fails has still been
                            ' counted in the progress shown.
                            RaiseEvent ChildRecordEvent(currentRecord, totalLinkedRecord)

                            ' Cleared for each row so the column list starts empty. Otherwise a
                            ' row would carry the previous row's columns and placeholders ahead of
                            ' its own.
                            sFieldList = ""
                            sValueList = ""
                            sActionSql = "INSERT INTO linkedtxnret ( "

                            ' A new command for each row, so no parameter from the previous row
                            ' remains in the collection.
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnID is the first column and has no leading comma, so the
                                ' INSERT text is well formed only when it is set.
                                If LinkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", LinkedTxn.TxnID)
                                    sFieldList = sFieldList & "TxnID"
                                    sValueList = sValueList & "@TxnID"
                                End If

                                ' TxnType, RefNumber and LinkType are bound as text, each only
                                ' when non-empty.
                                If LinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", LinkedTxn.TxnType)
                                    sFieldList = sFieldList & ",TxnType"
                                    sValueList = sValueList & ",@TxnType"
                                End If

                                If LinkedTxn.TxnDate <> "" Then
                                    ' Same culture rule as the check's dates: unreadable text
                                    ' throws, and only this linked row is skipped, not the others
                                    ' of the check.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(LinkedTxn.TxnDate))
                                    sFieldList = sFieldList & ",TxnDate"
                                    sValueList = sValueList & ",@TxnDate"
                                End If

                                If LinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", LinkedTxn.RefNumber)
                                    sFieldList = sFieldList & ",RefNumber"
                                    sValueList = sValueList & ",@RefNumber"
                                End If

                                If LinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", LinkedTxn.LinkType)
                                    sFieldList = sFieldList & ",LinkType"
                                    sValueList = sValueList & ",@LinkType"
                                End If

                                ' Parsed as Decimal with the current culture. A failure skips only
                                ' this linked row.
                                If LinkedTxn.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(LinkedTxn.Amount))
                                    sFieldList = sFieldList & ",Amount"
                                    sValueList = sValueList & ",@Amount"
                                End If

                                ' PARENT_IDKEY is written as the LinkedTxn object carries it. This
                                ' method never assigns it.
                                If LinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", LinkedTxn.PARENT_IDKEY)
                                    sFieldList = sFieldList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a row with no sequence number, and the column is then
                                ' left out of the INSERT. Any other value, including 0, is
                                ' written.
                                If LinkedTxn.SeqNum <> -1 Then
                                    ' AddWithValue sees a String here, so for a SeqNum of 3 the
                                    ' parameter carries the text "3" rather than an integer.
                                    .Parameters.AddWithValue("@SeqNum", LinkedTxn.SeqNum.ToString) ' this just winds up as the number
                                    sFieldList = sFieldList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' For example, with TxnID, TxnType and SeqNum 3 set, the text is
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                                ' @TxnID,@TxnType,@SeqNum )", with "3" bound third.
                                sActionSql = sActionSql & sFieldList & " ) VALUES ( " & sValueList & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sActionSql
                            End With
                            'Execute the SQL statement
                            commandAccess.ExecuteNonQuery()
                            ' Disposed after each row, before the next row assigns its own command
                            ' to commandAccess.
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The failure is recorded under the linked row's own TxnID, not the
                            ' parent check's TxnID.
                            glog.LogEntry(gError, "Error Populating Access db. TxnID:" & LinkedTxn.TxnID & ". " & sActionSql & " " & ex.Message, gMyName, False)
                            ' The table name is the fixed text "LinkedTxn", not the database table
                            ' name linkedtxnret.
                            NewError("LinkedTxn", "Populating Access", ex.Message, LinkedTxn.TxnID)
                        End Try

                    Next
                    ' Raised once per check after its rows, not once per pass, so listeners see
                    ' the table name and the blank name alternate for each check.
                    RaiseEvent ChildTableEvent("")

                End If
            Next

            '=========================================================================
            ' Now step through the ExpenseLineRet and insert them into the  database
            For Each Check In _checkList
                ' Same rule as the linked pass: a check without expense lines gets no
                ' DeleteChildRecordFromDB call, and cancellation is checked only here, between
                ' checks.
                If Check.expenseLineRetList.Count > 0 Then
                    ' Tested only for checks that have expense lines, and before the delete, so a
                    ' cancel leaves this check's stored expense lines untouched.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Keyed by the check's TxnID and run before this check's expense lines are
                    ' inserted.
                    DeleteChildRecordFromDB("expenselineret", Check.TxnID)
                    ' Raised after the delete and before the first insert, as in the linked pass.
                    RaiseEvent ChildTableEvent("ExpenseLineRet")

                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' Restarts for each check, so the position shown is within this check while
                    ' the total is across all written checks.
                    Dim currentRecord As Long = 0
                    For Each ExpenseLineRet In Check.expenseLineRetList
                        ' One Try per expense line, so a failure skips only that line.
                        Try

                            currentRecord += 1
                            ' Raised before the insert, so it counts rows attempted, not rows
                            ' written.
                            RaiseEvent ChildRecordEvent(currentRecord, totalExpenseLineRetRecord)

                            ' Lists reset for each expense line, so each INSERT names only its own
                            ' columns.
                            sFieldList = ""
                            sValueList = ""
                            sActionSql = "INSERT INTO expenselineret ( "

                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first column and has no leading comma, so the
                                ' INSERT text depends on it being set.
                                If ExpenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID identifies the expense line and is also the ID the
                                    ' Catch records when this row fails.
                                    .Parameters.AddWithValue("@TxnLineID", ExpenseLineRet.TxnLineID)
                                    sFieldList = sFieldList & "TxnLineID"
                                    sValueList = sValueList & "@TxnLineID"
                                End If

                                ' Account, customer, class, sales tax code and sales rep
                                ' references are each a ListID and FullName pair. Each half is
                                ' written only when non-empty.
                                If ExpenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", ExpenseLineRet.AccountRef_ListID)
                                    sFieldList = sFieldList & ",AccountRef_ListID"
                                    sValueList = sValueList & ",@AccountRef_ListID"
                                End If

                                If ExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", ExpenseLineRet.AccountRef_FullName)
                                    sFieldList = sFieldList & ",AccountRef_FullName"
                                    sValueList = sValueList & ",@AccountRef_FullName"
                                End If

                                If ExpenseLineRet.Amount <> "" Then
                                    ' Parsed with the current culture. A failure skips only this
                                    ' expense line, and the Catch logs it under its TxnLineID.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ExpenseLineRet.Amount))
                                    sFieldList = sFieldList & ",Amount"
                                    sValueList = sValueList & ",@Amount"
                                End If

                                ' An empty memo leaves the column out of the insert, instead of
                                ' binding null as the check UPDATE does.
                                If ExpenseLineRet.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", ExpenseLineRet.Memo)
                                    ' Memo is bracketed as an Access SQL keyword. Only the
                                    ' parameter's position matters, not its name.
                                    sFieldList = sFieldList & ",[Memo]"
                                    sValueList = sValueList & ",@FooMemo"
                                End If

                                If ExpenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", ExpenseLineRet.CustomerRef_ListID)
                                    sFieldList = sFieldList & ",CustomerRef_ListID"
                                    sValueList = sValueList & ",@CustomerRef_ListID"
                                End If

                                If ExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", ExpenseLineRet.CustomerRef_FullName)
                                    sFieldList = sFieldList & ",CustomerRef_FullName"
                                    sValueList = sValueList & ",@CustomerRef_FullName"
                                End If

                                If ExpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", ExpenseLineRet.ClassRef_ListID)
                                    sFieldList = sFieldList & ",ClassRef_ListID"
                                    sValueList = sValueList & ",@ClassRef_ListID"
                                End If

                                If ExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", ExpenseLineRet.ClassRef_FullName)
                                    sFieldList = sFieldList & ",ClassRef_FullName"
                                    sValueList = sValueList & ",@ClassRef_FullName"
                                End If

                                If ExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ExpenseLineRet.SalesTaxCodeRef_ListID)
                                    sFieldList = sFieldList & ",SalesTaxCodeRef_ListID"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                                End If

                                If ExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ExpenseLineRet.SalesTaxCodeRef_FullName)
                                    sFieldList = sFieldList & ",SalesTaxCodeRef_FullName"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is bound as the text received, with no check
                                ' against a set of values.
                                If ExpenseLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", ExpenseLineRet.BillableStatus)
                                    sFieldList = sFieldList & ",BillableStatus"
                                    sValueList = sValueList & ",@BillableStatus"
                                End If

                                If ExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", ExpenseLineRet.SalesRepRef_ListID)
                                    sFieldList = sFieldList & ",SalesRepRef_ListID"
                                    sValueList = sValueList & ",@SalesRepRef_ListID"
                                End If

                                If ExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", ExpenseLineRet.SalesRepRef_FullName)
                                    sFieldList = sFieldList & ",SalesRepRef_FullName"
                                    sValueList = sValueList & ",@SalesRepRef_FullName"
                                End If

                                ' The fifteen custom fields are each optional, and only the
                                ' non-empty ones become columns. For example, with only
                                ' CustomField2 and CustomField9 set, the insert names just those
                                ' two custom columns, in that order.
                                If ExpenseLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ExpenseLineRet.CustomField1)
                                    sFieldList = sFieldList & ",CustomField1"
                                    sValueList = sValueList & ",@CustomField1"
                                End If

                                If ExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ExpenseLineRet.CustomField2)
                                    sFieldList = sFieldList & ",CustomField2"
                                    sValueList = sValueList & ",@CustomField2"
                                End If

                                If ExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ExpenseLineRet.CustomField3)
                                    sFieldList = sFieldList & ",CustomField3"
                                    sValueList = sValueList & ",@CustomField3"
                                End If

                                If ExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ExpenseLineRet.CustomField4)
                                    sFieldList = sFieldList & ",CustomField4"
                                    sValueList = sValueList & ",@CustomField4"
                                End If

                                If ExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ExpenseLineRet.CustomField5)
                                    sFieldList = sFieldList & ",CustomField5"
                                    sValueList = sValueList & ",@CustomField5"
                                End If

                                If ExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ExpenseLineRet.CustomField6)
                                    sFieldList = sFieldList & ",CustomField6"
                                    sValueList = sValueList & ",@CustomField6"
                                End If

                                If ExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ExpenseLineRet.CustomField7)
                                    sFieldList = sFieldList & ",CustomField7"
                                    sValueList = sValueList & ",@CustomField7"
                                End If

                                If ExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ExpenseLineRet.CustomField8)
                                    sFieldList = sFieldList & ",CustomField8"
                                    sValueList = sValueList & ",@CustomField8"
                                End If

                                If ExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ExpenseLineRet.CustomField9)
                                    sFieldList = sFieldList & ",CustomField9"
                                    sValueList = sValueList & ",@CustomField9"
                                End If

                                If ExpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ExpenseLineRet.CustomField10)
                                    sFieldList = sFieldList & ",CustomField10"
                                    sValueList = sValueList & ",@CustomField10"
                                End If

                                If ExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ExpenseLineRet.CustomField11)
                                    sFieldList = sFieldList & ",CustomField11"
                                    sValueList = sValueList & ",@CustomField11"
                                End If

                                If ExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ExpenseLineRet.CustomField12)
                                    sFieldList = sFieldList & ",CustomField12"
                                    sValueList = sValueList & ",@CustomField12"
                                End If

                                If ExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ExpenseLineRet.CustomField13)
                                    sFieldList = sFieldList & ",CustomField13"
                                    sValueList = sValueList & ",@CustomField13"
                                End If

                                If ExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ExpenseLineRet.CustomField14)
                                    sFieldList = sFieldList & ",CustomField14"
                                    sValueList = sValueList & ",@CustomField14"
                                End If

                                If ExpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ExpenseLineRet.CustomField15)
                                    sFieldList = sFieldList & ",CustomField15"
                                    sValueList = sValueList & ",@CustomField15"
                                End If

                                ' Written only when non-empty. When it is empty, the PARENT_IDKEY
                                ' column is left out of the row.
                                If ExpenseLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ExpenseLineRet.PARENT_IDKEY)
                                    sFieldList = sFieldList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If
                                ' -1 means no sequence number, and the SeqNum column is then left
                                ' out.
                                If ExpenseLineRet.SeqNum <> -1 Then
                                    ' Bound as a string, as in the linked pass. The test above has
                                    ' already excluded -1.
                                    .Parameters.AddWithValue("@SeqNum", ExpenseLineRet.SeqNum.ToString) ' this just winds up as the number
                                    sFieldList = sFieldList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' For example, with TxnLineID, Amount and a SeqNum of 1 set, the
                                ' text is "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum )
                                ' VALUES ( @TxnLineID,@Amount,@SeqNum )".
                                sActionSql = sActionSql & sFieldList & " ) VALUES ( " & sValueList & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sActionSql
                            End With
                            'Execute the SQL statement
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' The log and NewError use the expense line's own TxnLineID, so the
                            ' parent check appears only through PARENT_IDKEY if that was written.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & ExpenseLineRet.TxnLineID & ". " & sActionSql & " " & ex.Message, gMyName, False)
                            ' Recorded under the fixed name "ExpenseLineRet" and the line's
                            ' TxnLineID.
                            NewError("ExpenseLineRet", "Populating Access", ex.Message, ExpenseLineRet.TxnLineID)
                        End Try

                    Next
                    ' Clears the table name for listeners once every expense line of this check
                    ' has been tried.
                    RaiseEvent ChildTableEvent("")

                End If
            Next

            '=========================================================================
            ' Now step through the ItemLineRet and insert them into the  database
            For Each Check In _checkList
                ' Checks without direct item lines are skipped here, including the
                ' DeleteChildRecordFromDB call. Their group lines are handled in the next pass.
                If Check.itemLineRetList.Count > 0 Then
                    ' Tested before the delete, so a cancel leaves this check's stored item lines
                    ' untouched.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Keyed by the check's TxnID. This pass runs before the group pass, whose
                    ' nested item lines go into the same itemlineret table.
                    DeleteChildRecordFromDB("itemlineret", Check.TxnID)
                    RaiseEvent ChildTableEvent("ItemLineRet")

                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim currentRecord As Long = 0
                    ' Only the check's direct item lines are walked here. Lines inside groups are
                    ' written by the group pass.
                    For Each ItemLineRet In Check.itemLineRetList
                        ' Per-line Try, so one failing item line does not stop the others of this
                        ' check.
                        Try
                            currentRecord += 1
                            ' The total is totalItemLineRetRecord, which excludes nested group
                            ' lines, so the position and the total here both count direct lines
                            ' only.
                            RaiseEvent ChildRecordEvent(currentRecord, totalItemLineRetRecord)

                            sFieldList = ""
                            sValueList = ""
                            sActionSql = "INSERT INTO itemlineret ( "

                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first column and has no leading comma. The
                                ' INSERT text depends on it being set.
                                If ItemLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is also the ID the Catch records for this row.
                                    .Parameters.AddWithValue("@TxnLineID", ItemLineRet.TxnLineID)
                                    sFieldList = sFieldList & "TxnLineID"
                                    sValueList = sValueList & "@TxnLineID"
                                End If

                                If ItemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", ItemLineRet.ItemRef_ListID)
                                    sFieldList = sFieldList & ",ItemRef_ListID"
                                    sValueList = sValueList & ",@ItemRef_ListID"
                                End If

                                If ItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ItemLineRet.ItemRef_FullName)
                                    sFieldList = sFieldList & ",ItemRef_FullName"
                                    sValueList = sValueList & ",@ItemRef_FullName"
                                End If

                                If ItemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", ItemLineRet.SalesRepRef_ListID)
                                    sFieldList = sFieldList & ",SalesRepRef_ListID"
                                    sValueList = sValueList & ",@SalesRepRef_ListID"
                                End If

                                If ItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", ItemLineRet.SalesRepRef_FullName)
                                    sFieldList = sFieldList & ",SalesRepRef_FullName"
                                    sValueList = sValueList & ",@SalesRepRef_FullName"
                                End If

                                ' The inventory site and site location pairs are each written half
                                ' by half, only when non-empty.
                                If ItemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", ItemLineRet.InvSiteRef_ListID)
                                    sFieldList = sFieldList & ",InvSiteRef_ListID"
                                    sValueList = sValueList & ",@InvSiteRef_ListID"
                                End If

                                If ItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", ItemLineRet.InvSiteRef_FullName)
                                    sFieldList = sFieldList & ",InvSiteRef_FullName"
                                    sValueList = sValueList & ",@InvSiteRef_FullName"
                                End If

                                If ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", ItemLineRet.InvSiteLocRef_ListID)
                                    sFieldList = sFieldList & ",InvSiteLocRef_ListID"
                                    sValueList = sValueList & ",@InvSiteLocRef_ListID"
                                End If

                                If ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", ItemLineRet.InvSiteLocRef_FullName)
                                    sFieldList = sFieldList & ",InvSiteLocRef_FullName"
                                    sValueList = sValueList & ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are bound as text without parsing.
                                If ItemLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", ItemLineRet.SerialNumber)
                                    sFieldList = sFieldList & ",SerialNumber"
                                    sValueList = sValueList & ",@SerialNumber"
                                End If

                                If ItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", ItemLineRet.LotNumber)
                                    sFieldList = sFieldList & ",LotNumber"
                                    sValueList = sValueList & ",@LotNumber"
                                End If

                                If ItemLineRet.Desc <> "" Then
                                    ' The parameter is named @FooDesc while the column is Desc.
                                    ' The name is never matched; only the position counts.
                                    .Parameters.AddWithValue("@FooDesc", ItemLineRet.Desc)
                                    ' DESC is an SQL keyword, so the column name must stay
                                    ' bracketed.
                                    sFieldList = sFieldList & ",[Desc]"
                                    sValueList = sValueList & ",@FooDesc"
                                End If

                                If ItemLineRet.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are each parsed on their own with
                                    ' the current culture. A failure in any of them skips the
                                    ' whole line.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemLineRet.Quantity))
                                    sFieldList = sFieldList & ",Quantity"
                                    sValueList = sValueList & ",@Quantity"
                                End If

                                ' UnitOfMeasure is bound as text. Quantity above is stored as a
                                ' parsed Decimal whatever the unit.
                                If ItemLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", ItemLineRet.UnitOfMeasure)
                                    sFieldList = sFieldList & ",UnitOfMeasure"
                                    sValueList = sValueList & ",@UnitOfMeasure"
                                End If

                                If ItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ItemLineRet.OverrideUOMSetRef_ListID)
                                    sFieldList = sFieldList & ",OverrideUOMSetRef_ListID"
                                    sValueList = sValueList & ",@OverrideUOMSetRef_ListID"
                                End If

                                If ItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ItemLineRet.OverrideUOMSetRef_FullName)
                                    sFieldList = sFieldList & ",OverrideUOMSetRef_FullName"
                                    sValueList = sValueList & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Cost and Amount are parsed independently. For example, Quantity
                                ' "2", Cost "5.00" and Amount "12.00" are written exactly as
                                ' given, with no check that they agree.
                                If ItemLineRet.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ItemLineRet.Cost))
                                    sFieldList = sFieldList & ",Cost"
                                    sValueList = sValueList & ",@Cost"
                                End If

                                If ItemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ItemLineRet.Amount))
                                    sFieldList = sFieldList & ",Amount"
                                    sValueList = sValueList & ",@Amount"
                                End If

                                If ItemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", ItemLineRet.CustomerRef_ListID)
                                    sFieldList = sFieldList & ",CustomerRef_ListID"
                                    sValueList = sValueList & ",@CustomerRef_ListID"
                                End If

                                If ItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", ItemLineRet.CustomerRef_FullName)
                                    sFieldList = sFieldList & ",CustomerRef_FullName"
                                    sValueList = sValueList & ",@CustomerRef_FullName"
                                End If

                                If ItemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", ItemLineRet.ClassRef_ListID)
                                    sFieldList = sFieldList & ",ClassRef_ListID"
                                    sValueList = sValueList & ",@ClassRef_ListID"
                                End If

                                If ItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", ItemLineRet.ClassRef_FullName)
                                    sFieldList = sFieldList & ",ClassRef_FullName"
                                    sValueList = sValueList & ",@ClassRef_FullName"
                                End If

                                If ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ItemLineRet.SalesTaxCodeRef_ListID)
                                    sFieldList = sFieldList & ",SalesTaxCodeRef_ListID"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                                End If

                                If ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ItemLineRet.SalesTaxCodeRef_FullName)
                                    sFieldList = sFieldList & ",SalesTaxCodeRef_FullName"
                                    sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                                End If

                                If ItemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", ItemLineRet.BillableStatus)
                                    sFieldList = sFieldList & ",BillableStatus"
                                    sValueList = sValueList & ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are written as text when
                                ' present. Nothing here checks that they refer to existing rows.
                                If ItemLineRet.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", ItemLineRet.LinkedTxnID)
                                    sFieldList = sFieldList & ",LinkedTxnID"
                                    sValueList = sValueList & ",@LinkedTxnID"
                                End If

                                If ItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", ItemLineRet.LinkedTxnLineID)
                                    sFieldList = sFieldList & ",LinkedTxnLineID"
                                    sValueList = sValueList & ",@LinkedTxnLineID"
                                End If

                                ' Custom fields follow the same optional rule as the expense
                                ' lines.
                                If ItemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ItemLineRet.CustomField1)
                                    sFieldList = sFieldList & ",CustomField1"
                                    sValueList = sValueList & ",@CustomField1"
                                End If

                                If ItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ItemLineRet.CustomField2)
                                    sFieldList = sFieldList & ",CustomField2"
                                    sValueList = sValueList & ",@CustomField2"
                                End If

                                If ItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ItemLineRet.CustomField3)
                                    sFieldList = sFieldList & ",CustomField3"
                                    sValueList = sValueList & ",@CustomField3"
                                End If

                                If ItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ItemLineRet.CustomField4)
                                    sFieldList = sFieldList & ",CustomField4"
                                    sValueList = sValueList & ",@CustomField4"
                                End If

                                If ItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ItemLineRet.CustomField5)
                                    sFieldList = sFieldList & ",CustomField5"
                                    sValueList = sValueList & ",@CustomField5"
                                End If

                                If ItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ItemLineRet.CustomField6)
                                    sFieldList = sFieldList & ",CustomField6"
                                    sValueList = sValueList & ",@CustomField6"
                                End If

                                If ItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ItemLineRet.CustomField7)
                                    sFieldList = sFieldList & ",CustomField7"
                                    sValueList = sValueList & ",@CustomField7"
                                End If

                                If ItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ItemLineRet.CustomField8)
                                    sFieldList = sFieldList & ",CustomField8"
                                    sValueList = sValueList & ",@CustomField8"
                                End If

                                If ItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ItemLineRet.CustomField9)
                                    sFieldList = sFieldList & ",CustomField9"
                                    sValueList = sValueList & ",@CustomField9"
                                End If

                                If ItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ItemLineRet.CustomField10)
                                    sFieldList = sFieldList & ",CustomField10"
                                    sValueList = sValueList & ",@CustomField10"
                                End If

                                If ItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ItemLineRet.CustomField11)
                                    sFieldList = sFieldList & ",CustomField11"
                                    sValueList = sValueList & ",@CustomField11"
                                End If

                                If ItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ItemLineRet.CustomField12)
                                    sFieldList = sFieldList & ",CustomField12"
                                    sValueList = sValueList & ",@CustomField12"
                                End If

                                If ItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ItemLineRet.CustomField13)
                                    sFieldList = sFieldList & ",CustomField13"
                                    sValueList = sValueList & ",@CustomField13"
                                End If

                                If ItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ItemLineRet.CustomField14)
                                    sFieldList = sFieldList & ",CustomField14"
                                    sValueList = sValueList & ",@CustomField14"
                                End If

                                If ItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ItemLineRet.CustomField15)
                                    sFieldList = sFieldList & ",CustomField15"
                                    sValueList = sValueList & ",@CustomField15"
                                End If

                                If ItemLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ItemLineRet.PARENT_IDKEY)
                                    sFieldList = sFieldList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If

                                ' Direct item lines use the same GroupPARENT_IDKEY column as
                                ' nested ones, written whenever the value is non-empty.
                                If ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", ItemLineRet.GroupPARENT_IDKEY)
                                    sFieldList = sFieldList & ",GroupPARENT_IDKEY"
                                    sValueList = sValueList & ",@GroupPARENT_IDKEY"
                                End If

                                ' -1 means no sequence number, and the column is omitted.
                                If ItemLineRet.SeqNum <> -1 Then
                                    ' Bound as text, as in the other passes.
                                    .Parameters.AddWithValue("@SeqNum", ItemLineRet.SeqNum.ToString) ' this just winds up as the number
                                    sFieldList = sFieldList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' For example, with TxnLineID, ItemRef_ListID and Quantity set,
                                ' the text is "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity )".
                                sActionSql = sActionSql & sFieldList & " ) VALUES ( " & sValueList & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sActionSql
                            End With
                            'Execute the SQL statement
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Catch ex As Exception
                            ' sActionSql here is the failing line's statement. If a
                            ' ChildRecordEvent handler threw before the reset, it still holds the
                            ' previous statement's text.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & ItemLineRet.TxnLineID & ". " & sActionSql & " " & ex.Message, gMyName, False)
                            ' Errors here are recorded under "ItemLineRet" and the line's own
                            ' TxnLineID.
                            NewError("ItemLineRet", "Populating Access", ex.Message, ItemLineRet.TxnLineID)
                        End Try

                    Next
                    ' Clears the table name once this check's direct item lines are done.
                    RaiseEvent ChildTableEvent("")

                End If
            Next

            '=========================================================================
            ' Now step through the itemGroupLineRet and insert them into the  database
            For Each Check In _checkList
                ' Cancellation is checked between checks only. A cancel in this last pass leaves
                ' the check rows and all earlier child passes complete.
                If Check.itemGroupLineRetList.Count > 0 Then
                    ' Tested once per check that has group lines, before the delete.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Keyed by the check's TxnID and run before this check's group rows are
                    ' inserted.
                    DeleteChildRecordFromDB("itemgrouplineret", Check.TxnID)
                    ' The event name and the NewError table name are "ItemGroupLine", while the
                    ' table written is itemgrouplineret.
                    RaiseEvent ChildTableEvent("ItemGroupLine")

                    ' The status text uses the name ItemGroupLine, as ChildTableEvent does.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    ' Restarts for each check and counts group rows only. Nested item lines do not
                    ' advance it.
                    Dim currentRecord As Long = 0
                    For Each ItemGroupLineRet In Check.itemGroupLineRetList
                        ' One Try spans a group row and all of its nested lines.
                        Try
                            currentRecord += 1
                            ' Raised before the group insert. The nested inserts below raise no
                            ' progress event.
                            RaiseEvent ChildRecordEvent(currentRecord, totalItemGroupLineRetRecord)

                            sFieldList = ""
                            sValueList = ""
                            ' Reset for the group row. The nested loop resets the same variables
                            ' again for each nested line.
                            sActionSql = "INSERT INTO itemgrouplineret ( "

                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first column and has no leading comma, so the
                                ' INSERT text depends on it being set.
                                If ItemGroupLineRet.TxnLineID <> "" Then
                                    ' The group's TxnLineID is used both here and as the key for
                                    ' the itemlineret delete after this insert.
                                    .Parameters.AddWithValue("@TxnLineID", ItemGroupLineRet.TxnLineID)
                                    sFieldList = sFieldList & "TxnLineID"
                                    sValueList = sValueList & "@TxnLineID"
                                End If

                                If ItemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", ItemGroupLineRet.ItemRef_ListID)
                                    sFieldList = sFieldList & ",ItemRef_ListID"
                                    sValueList = sValueList & ",@ItemRef_ListID"
                                End If

                                If ItemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ItemGroupLineRet.ItemRef_FullName)
                                    sFieldList = sFieldList & ",ItemRef_FullName"
                                    sValueList = sValueList & ",@ItemRef_FullName"
                                End If

                                ' ItemGroupRef names the group item, while ItemRef above is
                                ' written separately. Each half of each pair is optional.
                                If ItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", ItemGroupLineRet.ItemGroupRef_ListID)
                                    sFieldList = sFieldList & ",ItemGroupRef_ListID"
                                    sValueList = sValueList & ",@ItemGroupRef_ListID"
                                End If

                                If ItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", ItemGroupLineRet.ItemGroupRef_FullName)
                                    sFieldList = sFieldList & ",ItemGroupRef_FullName"
                                    sValueList = sValueList & ",@ItemGroupRef_FullName"
                                End If

                                If ItemGroupLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", ItemGroupLineRet.Desc)
                                    ' Bracketed for the same reason as the item line Desc column.
                                    sFieldList = sFieldList & ",[Desc]"
                                    sValueList = sValueList & ",@FooDesc"
                                End If

                                ' Same culture-dependent parse and the same failure rule as
                                ' TotalAmount below.
                                If ItemGroupLineRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemGroupLineRet.Quantity))
                                    sFieldList = sFieldList & ",Quantity"
                                    sValueList = sValueList & ",@Quantity"
                                End If

                                If ItemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", ItemGroupLineRet.UnitOfMeasure)
                                    sFieldList = sFieldList & ",UnitOfMeasure"
                                    sValueList = sValueList & ",@UnitOfMeasure"
                                End If

                                If ItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ItemGroupLineRet.OverrideUOMSetRef_ListID)
                                    sFieldList = sFieldList & ",OverrideUOMSetRef_ListID"
                                    sValueList = sValueList & ",@OverrideUOMSetRef_ListID"
                                End If

                                If ItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ItemGroupLineRet.OverrideUOMSetRef_FullName)
                                    sFieldList = sFieldList & ",OverrideUOMSetRef_FullName"
                                    sValueList = sValueList & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' A group line has TotalAmount rather than Cost and Amount. It is
                                ' parsed with the current culture, and a failure skips the group
                                ' row and all of its nested lines.
                                If ItemGroupLineRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ItemGroupLineRet.TotalAmount))
                                    sFieldList = sFieldList & ",TotalAmount"
                                    sValueList = sValueList & ",@TotalAmount"
                                End If


                                ' Custom fields of a group row follow the same optional rule as
                                ' item lines.
                                If ItemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", ItemGroupLineRet.CustomField1)
                                    sFieldList = sFieldList & ",CustomField1"
                                    sValueList = sValueList & ",@CustomField1"
                                End If

                                If ItemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ItemGroupLineRet.CustomField2)
                                    sFieldList = sFieldList & ",CustomField2"
                                    sValueList = sValueList & ",@CustomField2"
                                End If

                                If ItemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ItemGroupLineRet.CustomField3)
                                    sFieldList = sFieldList & ",CustomField3"
                                    sValueList = sValueList & ",@CustomField3"
                                End If

                                If ItemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ItemGroupLineRet.CustomField4)
                                    sFieldList = sFieldList & ",CustomField4"
                                    sValueList = sValueList & ",@CustomField4"
                                End If

                                If ItemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ItemGroupLineRet.CustomField5)
                                    sFieldList = sFieldList & ",CustomField5"
                                    sValueList = sValueList & ",@CustomField5"
                                End If

                                If ItemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ItemGroupLineRet.CustomField6)
                                    sFieldList = sFieldList & ",CustomField6"
                                    sValueList = sValueList & ",@CustomField6"
                                End If

                                If ItemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ItemGroupLineRet.CustomField7)
                                    sFieldList = sFieldList & ",CustomField7"
                                    sValueList = sValueList & ",@CustomField7"
                                End If

                                If ItemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ItemGroupLineRet.CustomField8)
                                    sFieldList = sFieldList & ",CustomField8"
                                    sValueList = sValueList & ",@CustomField8"
                                End If

                                If ItemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ItemGroupLineRet.CustomField9)
                                    sFieldList = sFieldList & ",CustomField9"
                                    sValueList = sValueList & ",@CustomField9"
                                End If

                                If ItemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ItemGroupLineRet.CustomField10)
                                    sFieldList = sFieldList & ",CustomField10"
                                    sValueList = sValueList & ",@CustomField10"
                                End If

                                If ItemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ItemGroupLineRet.CustomField11)
                                    sFieldList = sFieldList & ",CustomField11"
                                    sValueList = sValueList & ",@CustomField11"
                                End If

                                If ItemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ItemGroupLineRet.CustomField12)
                                    sFieldList = sFieldList & ",CustomField12"
                                    sValueList = sValueList & ",@CustomField12"
                                End If

                                If ItemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ItemGroupLineRet.CustomField13)
                                    sFieldList = sFieldList & ",CustomField13"
                                    sValueList = sValueList & ",@CustomField13"
                                End If

                                If ItemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ItemGroupLineRet.CustomField14)
                                    sFieldList = sFieldList & ",CustomField14"
                                    sValueList = sValueList & ",@CustomField14"
                                End If

                                If ItemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ItemGroupLineRet.CustomField15)
                                    sFieldList = sFieldList & ",CustomField15"
                                    sValueList = sValueList & ",@CustomField15"
                                End If

                                ' Written only when non-empty, as in the other child tables.
                                If ItemGroupLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ItemGroupLineRet.PARENT_IDKEY)
                                    sFieldList = sFieldList & ",PARENT_IDKEY"
                                    sValueList = sValueList & ",@PARENT_IDKEY"
                                End If
                                ' -1 means no sequence number, and the column is omitted.
                                If ItemGroupLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", ItemGroupLineRet.SeqNum.ToString) ' this just winds up as the number
                                    sFieldList = sFieldList & ",SeqNum"
                                    sValueList = sValueList & ",@SeqNum"
                                End If

                                ' For example, with TxnLineID, ItemGroupRef_ListID and TotalAmount
                                ' set, the text is "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                sActionSql = sActionSql & sFieldList & " ) VALUES ( " & sValueList & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sActionSql
                            End With
                            'Execute the SQL statement
                            commandAccess.ExecuteNonQuery()
                            ' Disposed before the delete and the nested inserts, which assign new
                            ' commands to commandAccess.
                            commandAccess.Dispose()
                            ' Runs only after the group row has been inserted without error. It is
                            ' keyed by the group line's TxnLineID, not by the check's TxnID. The
                            ' nested lines that follow go into itemlineret, the same table the
                            ' item line pass above has already filled with the check's direct item
                            ' lines.
                            DeleteChildRecordFromDB("itemlineret", ItemGroupLineRet.TxnLineID)
                            ' The nested item line inserts share the group line's Try block. An
                            ' exception in any of them stops the remaining nested lines of this
                            ' group. It is logged with the failing nested statement's SQL, but
                            ' under the group line's TxnLineID and the "ItemGroupLine" name. The
                            ' group row itself and any nested lines written before the failure
                            ' stay in the database. No ChildRecordEvent is raised for nested
                            ' lines.
                            For Each ItemLineRet In ItemGroupLineRet.itemLineRetList
                                ' Each nested line clears the shared lists, so no group column
                                ' leaks into the itemlineret insert.
                                sFieldList = ""
                                sValueList = ""
                                sActionSql = "INSERT INTO itemlineret ( "

                                ' Each nested line gets its own command, so parameters never carry
                                ' over from the previous nested line.
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    ' Nested item lines are built exactly like direct ones.
                                    ' TxnLineID must be present because it is the only column
                                    ' without a leading comma.
                                    If ItemLineRet.TxnLineID <> "" Then
                                        ' A nested line's TxnLineID is its own, not the group's.
                                        ' The group's ID appears only when an error is logged.
                                        .Parameters.AddWithValue("@TxnLineID", ItemLineRet.TxnLineID)
                                        sFieldList = sFieldList & "TxnLineID"
                                        sValueList = sValueList & "@TxnLineID"
                                    End If

                                    If ItemLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", ItemLineRet.ItemRef_ListID)
                                        sFieldList = sFieldList & ",ItemRef_ListID"
                                        sValueList = sValueList & ",@ItemRef_ListID"
                                    End If

                                    If ItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", ItemLineRet.ItemRef_FullName)
                                        sFieldList = sFieldList & ",ItemRef_FullName"
                                        sValueList = sValueList & ",@ItemRef_FullName"
                                    End If

                                    If ItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", ItemLineRet.SalesRepRef_ListID)
                                        sFieldList = sFieldList & ",SalesRepRef_ListID"
                                        sValueList = sValueList & ",@SalesRepRef_ListID"
                                    End If

                                    If ItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", ItemLineRet.SalesRepRef_FullName)
                                        sFieldList = sFieldList & ",SalesRepRef_FullName"
                                        sValueList = sValueList & ",@SalesRepRef_FullName"
                                    End If

                                    ' Inventory site fields are written half by half, as for
                                    ' direct lines.
                                    If ItemLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", ItemLineRet.InvSiteRef_ListID)
                                        sFieldList = sFieldList & ",InvSiteRef_ListID"
                                        sValueList = sValueList & ",@InvSiteRef_ListID"
                                    End If

                                    If ItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", ItemLineRet.InvSiteRef_FullName)
                                        sFieldList = sFieldList & ",InvSiteRef_FullName"
                                        sValueList = sValueList & ",@InvSiteRef_FullName"
                                    End If

                                    If ItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", ItemLineRet.InvSiteLocRef_ListID)
                                        sFieldList = sFieldList & ",InvSiteLocRef_ListID"
                                        sValueList = sValueList & ",@InvSiteLocRef_ListID"
                                    End If

                                    If ItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", ItemLineRet.InvSiteLocRef_FullName)
                                        sFieldList = sFieldList & ",InvSiteLocRef_FullName"
                                        sValueList = sValueList & ",@InvSiteLocRef_FullName"
                                    End If

                                    If ItemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", ItemLineRet.SerialNumber)
                                        sFieldList = sFieldList & ",SerialNumber"
                                        sValueList = sValueList & ",@SerialNumber"
                                    End If

                                    If ItemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", ItemLineRet.LotNumber)
                                        sFieldList = sFieldList & ",LotNumber"
                                        sValueList = sValueList & ",@LotNumber"
                                    End If

                                    If ItemLineRet.Desc <> "" Then
                                        ' Bracketed because DESC is an SQL keyword.
                                        .Parameters.AddWithValue("@FooDesc", ItemLineRet.Desc)
                                        sFieldList = sFieldList & ",[Desc]"
                                        sValueList = sValueList & ",@FooDesc"
                                    End If

                                    ' Parsed exactly as for direct item lines, so the same text
                                    ' gives the same Decimal in both passes.
                                    If ItemLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ItemLineRet.Quantity))
                                        sFieldList = sFieldList & ",Quantity"
                                        sValueList = sValueList & ",@Quantity"
                                    End If

                                    If ItemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", ItemLineRet.UnitOfMeasure)
                                        sFieldList = sFieldList & ",UnitOfMeasure"
                                        sValueList = sValueList & ",@UnitOfMeasure"
                                    End If

                                    If ItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ItemLineRet.OverrideUOMSetRef_ListID)
                                        sFieldList = sFieldList & ",OverrideUOMSetRef_ListID"
                                        sValueList = sValueList & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If ItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ItemLineRet.OverrideUOMSetRef_FullName)
                                        sFieldList = sFieldList & ",OverrideUOMSetRef_FullName"
                                        sValueList = sValueList & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If ItemLineRet.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(ItemLineRet.Cost))
                                        sFieldList = sFieldList & ",Cost"
                                        sValueList = sValueList & ",@Cost"
                                    End If

                                    If ItemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ItemLineRet.Amount))
                                        sFieldList = sFieldList & ",Amount"
                                        sValueList = sValueList & ",@Amount"
                                    End If

                                    If ItemLineRet.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", ItemLineRet.CustomerRef_ListID)
                                        sFieldList = sFieldList & ",CustomerRef_ListID"
                                        sValueList = sValueList & ",@CustomerRef_ListID"
                                    End If

                                    If ItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", ItemLineRet.CustomerRef_FullName)
                                        sFieldList = sFieldList & ",CustomerRef_FullName"
                                        sValueList = sValueList & ",@CustomerRef_FullName"
                                    End If

                                    If ItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", ItemLineRet.ClassRef_ListID)
                                        sFieldList = sFieldList & ",ClassRef_ListID"
                                        sValueList = sValueList & ",@ClassRef_ListID"
                                    End If

                                    If ItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", ItemLineRet.ClassRef_FullName)
                                        sFieldList = sFieldList & ",ClassRef_FullName"
                                        sValueList = sValueList & ",@ClassRef_FullName"
                                    End If

                                    If ItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ItemLineRet.SalesTaxCodeRef_ListID)
                                        sFieldList = sFieldList & ",SalesTaxCodeRef_ListID"
                                        sValueList = sValueList & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If ItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ItemLineRet.SalesTaxCodeRef_FullName)
                                        sFieldList = sFieldList & ",SalesTaxCodeRef_FullName"
                                        sValueList = sValueList & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If ItemLineRet.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", ItemLineRet.BillableStatus)
                                        sFieldList = sFieldList & ",BillableStatus"
                                        sValueList = sValueList & ",@BillableStatus"
                                    End If

                                    ' Linked IDs are written as text when present, as for direct
                                    ' lines.
                                    If ItemLineRet.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", ItemLineRet.LinkedTxnID)
                                        sFieldList = sFieldList & ",LinkedTxnID"
                                        sValueList = sValueList & ",@LinkedTxnID"
                                    End If

                                    If ItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", ItemLineRet.LinkedTxnLineID)
                                        sFieldList = sFieldList & ",LinkedTxnLineID"
                                        sValueList = sValueList & ",@LinkedTxnLineID"
                                    End If

                                    If ItemLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", ItemLineRet.CustomField1)
                                        sFieldList = sFieldList & ",CustomField1"
                                        sValueList = sValueList & ",@CustomField1"
                                    End If

                                    If ItemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", ItemLineRet.CustomField2)
                                        sFieldList = sFieldList & ",CustomField2"
                                        sValueList = sValueList & ",@CustomField2"
                                    End If

                                    If ItemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", ItemLineRet.CustomField3)
                                        sFieldList = sFieldList & ",CustomField3"
                                        sValueList = sValueList & ",@CustomField3"
                                    End If

                                    If ItemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", ItemLineRet.CustomField4)
                                        sFieldList = sFieldList & ",CustomField4"
                                        sValueList = sValueList & ",@CustomField4"
                                    End If

                                    If ItemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", ItemLineRet.CustomField5)
                                        sFieldList = sFieldList & ",CustomField5"
                                        sValueList = sValueList & ",@CustomField5"
                                    End If

                                    If ItemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", ItemLineRet.CustomField6)
                                        sFieldList = sFieldList & ",CustomField6"
                                        sValueList = sValueList & ",@CustomField6"
                                    End If

                                    If ItemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", ItemLineRet.CustomField7)
                                        sFieldList = sFieldList & ",CustomField7"
                                        sValueList = sValueList & ",@CustomField7"
                                    End If

                                    If ItemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", ItemLineRet.CustomField8)
                                        sFieldList = sFieldList & ",CustomField8"
                                        sValueList = sValueList & ",@CustomField8"
                                    End If

                                    If ItemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", ItemLineRet.CustomField9)
                                        sFieldList = sFieldList & ",CustomField9"
                                        sValueList = sValueList & ",@CustomField9"
                                    End If

                                    If ItemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", ItemLineRet.CustomField10)
                                        sFieldList = sFieldList & ",CustomField10"
                                        sValueList = sValueList & ",@CustomField10"
                                    End If

                                    If ItemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", ItemLineRet.CustomField11)
                                        sFieldList = sFieldList & ",CustomField11"
                                        sValueList = sValueList & ",@CustomField11"
                                    End If

                                    If ItemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", ItemLineRet.CustomField12)
                                        sFieldList = sFieldList & ",CustomField12"
                                        sValueList = sValueList & ",@CustomField12"
                                    End If

                                    If ItemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", ItemLineRet.CustomField13)
                                        sFieldList = sFieldList & ",CustomField13"
                                        sValueList = sValueList & ",@CustomField13"
                                    End If

                                    If ItemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", ItemLineRet.CustomField14)
                                        sFieldList = sFieldList & ",CustomField14"
                                        sValueList = sValueList & ",@CustomField14"
                                    End If

                                    If ItemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", ItemLineRet.CustomField15)
                                        sFieldList = sFieldList & ",CustomField15"
                                        sValueList = sValueList & ",@CustomField15"
                                    End If

                                    If ItemLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", ItemLineRet.PARENT_IDKEY)
                                        sFieldList = sFieldList & ",PARENT_IDKEY"
                                        sValueList = sValueList & ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is written as the nested line carries it.
                                    ' This method does not fill it from the group row.
                                    If ItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", ItemLineRet.GroupPARENT_IDKEY)
                                        sFieldList = sFieldList & ",GroupPARENT_IDKEY"
                                        sValueList = sValueList & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' -1 means no sequence number, and the column is omitted.
                                    If ItemLineRet.SeqNum <> -1 Then
                                        ' Bound as text, as in the other passes.
                                        .Parameters.AddWithValue("@SeqNum", ItemLineRet.SeqNum.ToString) ' this just winds up as the number
                                        sFieldList = sFieldList & ",SeqNum"
                                        sValueList = sValueList & ",@SeqNum"
                                    End If

                                    ' Same INSERT shape as the direct item line pass, into the
                                    ' same itemlineret table.
                                    sActionSql = sActionSql & sFieldList & " ) VALUES ( " & sValueList & " )"

                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sActionSql
                                End With
                                'Execute the SQL statement
                                commandAccess.ExecuteNonQuery()
                                ' Disposed after each nested line. The next nested line or group
                                ' row creates a new command.
                                commandAccess.Dispose()

                            Next
                        Catch ex As Exception
                            ' Covers both the group row and its nested lines. sActionSql names
                            ' whichever statement failed, while the ID is always the group line's
                            ' TxnLineID.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & ItemGroupLineRet.TxnLineID & ". " & sActionSql & " " & ex.Message, gMyName, False)
                            ' Recorded under "ItemGroupLine" whether the group row or a nested
                            ' line failed.
                            NewError("ItemGroupLine", "Populating Access", ex.Message, ItemGroupLineRet.TxnLineID)
                        End Try


                    Next
                    ' Raised once per check after all its group lines and their nested lines.
                    RaiseEvent ChildTableEvent("")

                End If
            Next
        End If

    End Sub


End Class
