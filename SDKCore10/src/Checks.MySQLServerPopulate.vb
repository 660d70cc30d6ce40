Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports LSSchedulerServerController

Partial Public Class Checks

#Region "MySQLServer Methods"
    ''' <summary>
    ''' Writes each check in _checkList to the `check` table, updating when a row with the same
    ''' TxnID is found and inserting otherwise. When gSupportSubTablesPopulate is True, it then
    ''' makes four passes over the list, for linkedtxnret, expenselineret, itemlineret and
    ''' itemgrouplineret. In each pass, every check's child rows are deleted and then inserted
    ''' again. Every check and child row runs in its own command, and Exit Sub on cancel does not
    ''' undo rows this method has already written.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _checkList As List(Of Check))
        '*****************************************************************************************
        '   PURPOSE: This Sub Populates MySQL server db with data. 
        '   ACCEPTS: _checkList = List(Of Check); List of returned Checks.
        '   RETURNS: None
        '       
        '   CHANGES: 
        '   9/24/2007 - Created
        '
        '*****************************************************************************************

        'local vars
        Dim sSQLCmdCount As String = ""
        ' sSQLCmdInsert holds the UPDATE or INSERT text being built and is reused by every child
        ' insert. The error logs include it.
        Dim sSQLCmdInsert As String = ""
        ' sFields collects the column names of the INSERT being built, one for each non-empty
        ' property, with every name after the first preceded by a comma. The main insert and every
        ' child insert reset and reuse it.
        Dim sFields As String = ""
        ' sValues collects the matching parameter names in the same order as sFields, so the nth
        ' column in the list receives the nth parameter. A block that appended to one list and not
        ' the other would shift every value after it onto the wrong column.
        Dim sValues As String = ""
        Dim sSQLCmd As String = ""

        ' Declared as Object so the ExecuteScalar result can be stored without conversion. It
        ' starts at 0, which selects the insert branch when no lookup has run.
        Dim iExistingRecord As Object = 0

        ' These totals are summed over all checks in the first loop and passed as the denominator
        ' of ChildRecordEvent. For example, checks with 2, 0 and 4 linked transactions give
        ' totalLinkedTxn = 6.
        Dim totalLinkedTxn As Long = 0
        ' All four totals are added only after the check's own row has been written, inside the
        ' same Try. A check whose update or insert throws therefore adds nothing to them, although
        ' its child rows are still written in the passes below.
        Dim totalExpenseLineRet As Long = 0
        ' totalItemLineRet sums only each check's own itemLineRetList. Item lines nested under
        ' group lines are not added here or anywhere else in this method.
        Dim totalItemLineRet As Long = 0
        Dim totalItemGroupLineRet As Long = 0

        'populate check table 
        For Each _check In _checkList

            ' Each check has its own Try, so one failing check is logged and recorded through
            ' NewError and the loop goes on with the next check.
            Try

                ' One status event is raised for each check, before any database call for it.
                RaiseEvent StatusEvent("Sending to database: Check")

                'check for cancel
                If gCancel = True Then
                    ' CancelEvent is raised before leaving so listeners learn of the stop. Nothing
                    ' has been written yet for the check being looked at, while every earlier
                    ' check in the list keeps its row.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside the Try leaves without entering the Catch, so a cancel
                    ' records no error. None of the child passes below run for any check.
                    Exit Sub
                End If

                'check for existing record
                'only check for existing txnid when table support userdatafield
                'no need sql select when table has empty or no records
                'if table has records, then lookup by txnid.  probably does not have txnline id and can't lookup by txnline id
                If (gSupportUserDataField = True) Or (gAppendData = "") Or (gTableHasRecords = True) Then    'txnlineid not available
                    ' CHECK is a reserved word in MySQL, so the table name must stay in backticks
                    ' in every statement here.
                    sSQLCmdCount = "SELECT COUNT(*) FROM `check` WHERE TxnID = @TxnID"
                    ' The command is bound to oConnMySQL, which this method never opens or closes.
                    ' The connection has to be open before the call, otherwise ExecuteScalar
                    ' throws and this check is logged as failed.
                    commandMySQL = New MySqlCommand(sSQLCmdCount, oConnMySQL)
                    ' The TxnID is passed as a parameter, so its text reaches the server as a
                    ' value and not as part of the SQL.
                    commandMySQL.Parameters.AddWithValue("@TxnID", _check.TxnID)
                    ' COUNT(*) comes back as an object, and the comparison below relies on late
                    ' binding to compare it with 0. A count above 1 means several rows share the
                    ' TxnID, and the UPDATE's WHERE then changes all of them.
                    iExistingRecord = commandMySQL.ExecuteScalar
                End If

                ' This method assigns iExistingRecord only in the lookup above and never resets it
                ' between checks. The flags in that condition are not assigned by this method. For
                ' example, with a count of 1 for the first check and 0 for the second, the first
                ' check is updated and the second is inserted.
                If iExistingRecord > 0 Then

                    'Prepare UPDATE SQL Statement
                    sSQLCmdInsert = "UPDATE `check` Set "

                    ' Parameters are bound by name, so the order of AddWithValue calls need not
                    ' match the order of the names in the SQL text.
                    commandMySQL = New MySqlCommand
                    ' The With block sends every AddWithValue below to this one command, while the
                    ' SET text is built alongside in sSQLCmdInsert. The two are joined only when
                    ' CommandText is set at the end.
                    With commandMySQL

                        ' The command was created on the line above, so its collection is already
                        ' empty. Clearing it keeps this statement's parameters limited to what the
                        ' blocks below add.
                        .Parameters.Clear()

                        'build sql command
                        If _check.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the text with the current culture. Text it
                            ' cannot parse throws FormatException, which the Catch below turns
                            ' into a logged error for this check.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_check.TimeCreated))

                            ' TimeCreated is the only SET fragment with no leading comma. When
                            ' TimeCreated is empty, the first fragment written is, for example,
                            ' ",TimeModified=@TimeModified", giving "UPDATE `check` Set
                            ' ,TimeModified=...". The Replace after the last field repairs that
                            ' text.
                            sSQLCmdInsert = sSQLCmdInsert & "TimeCreated=@TimeCreated"
                        End If

                        ' An empty TimeModified leaves the column out of the SET list, so the
                        ' stored row keeps its earlier modification time rather than being
                        ' cleared.
                        If _check.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_check.TimeModified))

                            sSQLCmdInsert = sSQLCmdInsert & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is bound as text without parsing, so whatever the check
                        ' carries is stored as is. An empty value keeps the stored one.
                        If _check.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _check.EditSequence)

                            sSQLCmdInsert = sSQLCmdInsert & ",EditSequence=@EditSequence"
                        End If

                        ' TxnNumber is the only check field parsed as an integer. For example
                        ' "1042" binds as 1042, while "" skips the block and keeps the stored
                        ' number.
                        If _check.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-numeric text or on a value outside the
                            ' Int32 range, and this check then fails as a whole.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_check.TxnNumber))

                            sSQLCmdInsert = sSQLCmdInsert & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference and text columns in the UPDATE are always assigned. An empty
                        ' value is sent as DBNull, so an emptied field clears the stored column.
                        ' Date, number and boolean fields such as TxnDate and Amount are assigned
                        ' only when non-empty, so an empty one keeps the stored value.
                        If _check.AccountRef_ListID <> "" Then
                            ' AccountRef_ListID is the first field assigned on every update, so
                            ' the SET list always holds at least this one assignment and never
                            ' reaches the WHERE clause empty.
                            .Parameters.AddWithValue("@AccountRef_ListID", _check.AccountRef_ListID)
                        Else
                            ' Convert.DBNull binds SQL NULL for the column.
                            .Parameters.AddWithValue("@AccountRef_ListID", Convert.DBNull)
                        End If
                        ' The fragment is appended after the If, outside both branches, so the
                        ' column is named in the SET list whether its parameter holds a value or
                        ' DBNull.
                        sSQLCmdInsert = sSQLCmdInsert & ",AccountRef_ListID=@AccountRef_ListID"

                        If _check.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _check.AccountRef_FullName)
                        Else
                            .Parameters.AddWithValue("@AccountRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",AccountRef_FullName=@AccountRef_FullName"

                        ' The payee ID and name are bound separately. A check that carries a name
                        ' but no ID stores the name and sets the ID column to NULL.
                        If _check.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _check.PayeeEntityRef_ListID)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"

                        If _check.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _check.PayeeEntityRef_FullName)
                        Else
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"

                        ' RefNumber is bound as text and not parsed, so a value such as "00123"
                        ' reaches the command with its leading zeros.
                        If _check.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _check.RefNumber)
                        Else
                            .Parameters.AddWithValue("@RefNumber", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",RefNumber=@RefNumber"

                        ' TxnDate is skipped when empty, so a blank date never overwrites a stored
                        ' date with NULL.
                        If _check.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_check.TxnDate))

                            sSQLCmdInsert = sSQLCmdInsert & ",TxnDate=@TxnDate"
                        End If

                        If _check.Amount <> "" Then
                            ' Convert.ToDecimal parses with the current culture's decimal and
                            ' group separators, so the same text can give a different value or
                            ' fail under another culture.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_check.Amount))

                            sSQLCmdInsert = sSQLCmdInsert & ",Amount=@Amount"
                        End If

                        ' The currency reference fields are always assigned, so a check with no
                        ' currency stores NULL in both currency columns on update. ExchangeRate
                        ' below instead keeps its stored value when empty.
                        If _check.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _check.CurrencyRef_ListID)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_ListID", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",CurrencyRef_ListID=@CurrencyRef_ListID"

                        If _check.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _check.CurrencyRef_FullName)
                        Else
                            .Parameters.AddWithValue("@CurrencyRef_FullName", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",CurrencyRef_FullName=@CurrencyRef_FullName"

                        ' ExchangeRate is parsed as a decimal like Amount. Text that fails to
                        ' parse makes this check throw before the UPDATE is sent.
                        If _check.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_check.ExchangeRate))

                            sSQLCmdInsert = sSQLCmdInsert & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' AmountInHomeCurrency is parsed and written only when present. It is not
                        ' computed from Amount and ExchangeRate here.
                        If _check.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_check.AmountInHomeCurrency))

                            sSQLCmdInsert = sSQLCmdInsert & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' A check whose Memo arrives empty gets NULL in the stored Memo column on
                        ' update, while the INSERT path leaves the column out.
                        If _check.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _check.Memo)
                        Else
                            .Parameters.AddWithValue("@Memo", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Memo=@Memo"

                        ' Each address part has its own parameter and fragment. Emptying one part,
                        ' for example Addr2, sets only that column to NULL and leaves the other
                        ' parts as sent.
                        If _check.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", _check.Address_Addr1)
                        Else
                            .Parameters.AddWithValue("@Address_Addr1", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Addr1=@Address_Addr1"

                        If _check.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", _check.Address_Addr2)
                        Else
                            .Parameters.AddWithValue("@Address_Addr2", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Addr2=@Address_Addr2"

                        If _check.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", _check.Address_Addr3)
                        Else
                            .Parameters.AddWithValue("@Address_Addr3", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Addr3=@Address_Addr3"

                        If _check.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", _check.Address_Addr4)
                        Else
                            .Parameters.AddWithValue("@Address_Addr4", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Addr4=@Address_Addr4"

                        If _check.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", _check.Address_Addr5)
                        Else
                            .Parameters.AddWithValue("@Address_Addr5", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Addr5=@Address_Addr5"

                        ' City, State, PostalCode and Country follow the same pattern as the
                        ' address lines: each is always named in SET and bound to DBNull when
                        ' empty.
                        If _check.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", _check.Address_City)
                        Else
                            .Parameters.AddWithValue("@Address_City", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_City=@Address_City"

                        If _check.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", _check.Address_State)
                        Else
                            .Parameters.AddWithValue("@Address_State", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_State=@Address_State"

                        If _check.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", _check.Address_PostalCode)
                        Else
                            .Parameters.AddWithValue("@Address_PostalCode", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_PostalCode=@Address_PostalCode"

                        If _check.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", _check.Address_Country)
                        Else
                            .Parameters.AddWithValue("@Address_Country", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Country=@Address_Country"

                        ' Address_Note is the last always-assigned column. The fields after it are
                        ' written only when non-empty.
                        If _check.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", _check.Address_Note)
                        Else
                            .Parameters.AddWithValue("@Address_Note", Convert.DBNull)
                        End If
                        sSQLCmdInsert = sSQLCmdInsert & ",Address_Note=@Address_Note"

                        If _check.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding white space. Any other text throws,
                            ' which fails this check.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_check.IsToBePrinted))

                            sSQLCmdInsert = sSQLCmdInsert & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        ' IsTaxIncluded uses the same Convert.ToBoolean parse as IsToBePrinted, so
                        ' any text other than a boolean name fails the whole check.
                        If _check.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_check.IsTaxIncluded))

                            sSQLCmdInsert = sSQLCmdInsert & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' Unlike the other reference fields, the sales tax code fields are only
                        ' assigned when non-empty, so an empty value keeps what is stored.
                        If _check.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _check.SalesTaxCodeRef_ListID)
                            sSQLCmdInsert = sSQLCmdInsert & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If _check.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _check.SalesTaxCodeRef_FullName)
                            sSQLCmdInsert = sSQLCmdInsert & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID and UserData are also only assigned when non-empty, so an
                        ' empty value leaves the stored column unchanged.
                        If _check.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _check.ExternalGUID)

                            sSQLCmdInsert = sSQLCmdInsert & ",ExternalGUID=@ExternalGUID"
                        End If

                        If _check.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _check.UserData)

                            sSQLCmdInsert = sSQLCmdInsert & ",UserData=@UserData"
                        End If
                        ' The text to match must equal the prefix set when the UPDATE was started,
                        ' character for character, including the backticks and the case of Set.
                        ' For example, with TimeCreated empty and TimeModified set, "UPDATE
                        ' `check` Set ,TimeModified=@TimeModified,..." becomes "UPDATE `check` Set
                        ' TimeModified=@TimeModified,...". When TimeCreated is present, the text
                        ' has no such prefix and nothing changes.
                        sSQLCmdInsert = sSQLCmdInsert.Replace("UPDATE `check` Set ,", "UPDATE `check` Set ")

                        ' The WHERE clause must follow every SET fragment, so this block has to
                        ' stay last in the UPDATE.
                        If _check.TxnID <> "" Then
                            ' This is the same TxnID that the lookup counted, so the UPDATE
                            ' changes the rows that made iExistingRecord greater than zero.
                            .Parameters.AddWithValue("@TxnID", _check.TxnID)

                            ' The WHERE clause is appended after the Replace has run, so the
                            ' Replace only ever sees the SET part of the statement.
                            sSQLCmdInsert = sSQLCmdInsert & " WHERE TxnID=@TxnID"
                        End If


                        'execute sql statement
                        .Connection = oConnMySQL
                        ' Text makes the built statement, with its named parameters, run as
                        ' written.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after every fragment is appended, so the
                        ' command always runs the complete statement.
                        .CommandText = sSQLCmdInsert
                    End With
                    ' gRowsUpdated is only incremented after this call returns, so a failed update
                    ' is not counted.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed once the update has run. The next statement always
                    ' starts from a new command.
                    commandMySQL.Dispose()

                    'record already exists. update existing record
                    gRowsUpdated += 1
                Else
                    'record does not exists. insert new record
                    sFields = ""
                    ' sFields and sValues are shared with the child inserts below, so they are
                    ' reset before every statement.
                    sValues = ""

                    'prepare insert SQL statement
                    sSQLCmdInsert = "INSERT INTO `check` ( "

                    ' The INSERT also uses a fresh command, so no parameter from the lookup or
                    ' from an earlier check is present.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()

                        'build sql command
                        If _check.TxnID <> "" Then
                            ' TxnID is the only INSERT fragment without a leading comma, so this
                            ' block has to stay first for the column list to start correctly.
                            .Parameters.AddWithValue("@TxnID", _check.TxnID)

                            sFields = sFields & "TxnID"
                            sValues = sValues & "@TxnID"
                        End If

                        If _check.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are parsed with Convert.ToDateTime in
                            ' the INSERT too. A date that the update path would reject fails the
                            ' insert the same way.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_check.TimeCreated))

                            sFields = sFields & ",TimeCreated"
                            sValues = sValues & ",@TimeCreated"
                        End If

                        If _check.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_check.TimeModified))

                            sFields = sFields & ",TimeModified"
                            sValues = sValues & ",@TimeModified"
                        End If

                        If _check.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _check.EditSequence)

                            sFields = sFields & ",EditSequence"
                            sValues = sValues & ",@EditSequence"
                        End If

                        If _check.TxnNumber <> "" Then
                            ' The INSERT parses TxnNumber with Int32.Parse just as the UPDATE
                            ' does. "12a", or a number past 2147483647, fails this check in either
                            ' branch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_check.TxnNumber))

                            sFields = sFields & ",TxnNumber"
                            sValues = sValues & ",@TxnNumber"
                        End If

                        ' The INSERT omits a column whose value is empty, so the column gets its
                        ' table default. The UPDATE branch writes NULL for the same empty
                        ' reference or text field.
                        If _check.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _check.AccountRef_ListID)

                            sFields = sFields & ",AccountRef_ListID"
                            sValues = sValues & ",@AccountRef_ListID"
                        End If

                        ' Unlike the UPDATE, an empty AccountRef_FullName here leaves the column
                        ' out instead of binding DBNull.
                        If _check.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _check.AccountRef_FullName)

                            sFields = sFields & ",AccountRef_FullName"
                            sValues = sValues & ",@AccountRef_FullName"
                        End If

                        If _check.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _check.PayeeEntityRef_ListID)

                            sFields = sFields & ",PayeeEntityRef_ListID"
                            sValues = sValues & ",@PayeeEntityRef_ListID"
                        End If

                        If _check.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _check.PayeeEntityRef_FullName)

                            sFields = sFields & ",PayeeEntityRef_FullName"
                            sValues = sValues & ",@PayeeEntityRef_FullName"
                        End If

                        ' RefNumber stays text in the INSERT as well, with no parsing.
                        If _check.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _check.RefNumber)

                            sFields = sFields & ",RefNumber"
                            sValues = sValues & ",@RefNumber"
                        End If

                        ' TxnDate is written only when present, so a new row with no date gets the
                        ' column default.
                        If _check.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_check.TxnDate))

                            sFields = sFields & ",TxnDate"
                            sValues = sValues & ",@TxnDate"
                        End If

                        ' Amount is parsed with Convert.ToDecimal. For example, "150.25" binds as
                        ' 150.25 under a culture whose decimal separator is a period.
                        If _check.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_check.Amount))

                            sFields = sFields & ",Amount"
                            sValues = sValues & ",@Amount"
                        End If

                        ' The currency reference columns are written only when present, so a new
                        ' row for a check with no currency omits both.
                        If _check.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _check.CurrencyRef_ListID)

                            sFields = sFields & ",CurrencyRef_ListID"
                            sValues = sValues & ",@CurrencyRef_ListID"
                        End If

                        If _check.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _check.CurrencyRef_FullName)

                            sFields = sFields & ",CurrencyRef_FullName"
                            sValues = sValues & ",@CurrencyRef_FullName"
                        End If

                        If _check.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_check.ExchangeRate))

                            sFields = sFields & ",ExchangeRate"
                            sValues = sValues & ",@ExchangeRate"
                        End If

                        If _check.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_check.AmountInHomeCurrency))

                            sFields = sFields & ",AmountInHomeCurrency"
                            sValues = sValues & ",@AmountInHomeCurrency"
                        End If

                        ' Memo, the address parts and the note each add one column and one
                        ' parameter only when non-empty. A check with no address at all inserts
                        ' none of the address columns.
                        If _check.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _check.Memo)

                            sFields = sFields & ",Memo"
                            sValues = sValues & ",@Memo"
                        End If

                        If _check.Address_Addr1 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr1", _check.Address_Addr1)

                            sFields = sFields & ",Address_Addr1"
                            sValues = sValues & ",@Address_Addr1"
                        End If

                        If _check.Address_Addr2 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr2", _check.Address_Addr2)

                            sFields = sFields & ",Address_Addr2"
                            sValues = sValues & ",@Address_Addr2"
                        End If

                        If _check.Address_Addr3 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr3", _check.Address_Addr3)

                            sFields = sFields & ",Address_Addr3"
                            sValues = sValues & ",@Address_Addr3"
                        End If

                        If _check.Address_Addr4 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr4", _check.Address_Addr4)

                            sFields = sFields & ",Address_Addr4"
                            sValues = sValues & ",@Address_Addr4"
                        End If

                        If _check.Address_Addr5 <> "" Then
                            .Parameters.AddWithValue("@Address_Addr5", _check.Address_Addr5)

                            sFields = sFields & ",Address_Addr5"
                            sValues = sValues & ",@Address_Addr5"
                        End If

                        If _check.Address_City <> "" Then
                            .Parameters.AddWithValue("@Address_City", _check.Address_City)

                            sFields = sFields & ",Address_City"
                            sValues = sValues & ",@Address_City"
                        End If

                        If _check.Address_State <> "" Then
                            .Parameters.AddWithValue("@Address_State", _check.Address_State)

                            sFields = sFields & ",Address_State"
                            sValues = sValues & ",@Address_State"
                        End If

                        If _check.Address_PostalCode <> "" Then
                            .Parameters.AddWithValue("@Address_PostalCode", _check.Address_PostalCode)

                            sFields = sFields & ",Address_PostalCode"
                            sValues = sValues & ",@Address_PostalCode"
                        End If

                        If _check.Address_Country <> "" Then
                            .Parameters.AddWithValue("@Address_Country", _check.Address_Country)

                            sFields = sFields & ",Address_Country"
                            sValues = sValues & ",@Address_Country"
                        End If

                        If _check.Address_Note <> "" Then
                            .Parameters.AddWithValue("@Address_Note", _check.Address_Note)

                            sFields = sFields & ",Address_Note"
                            sValues = sValues & ",@Address_Note"
                        End If

                        If _check.IsToBePrinted <> "" Then
                            ' IsToBePrinted is converted with Convert.ToBoolean before binding, so
                            ' the INSERT stores a boolean rather than the text.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_check.IsToBePrinted))

                            sFields = sFields & ",IsToBePrinted"
                            sValues = sValues & ",@IsToBePrinted"
                        End If

                        If _check.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_check.IsTaxIncluded))

                            sFields = sFields & ",IsTaxIncluded"
                            sValues = sValues & ",@IsTaxIncluded"
                        End If

                        ' The sales tax code fields are optional in both branches, and the INSERT
                        ' omits them when empty.
                        If _check.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _check.SalesTaxCodeRef_ListID)

                            sFields = sFields & ",SalesTaxCodeRef_ListID"
                            sValues = sValues & ",@SalesTaxCodeRef_ListID"
                        End If

                        If _check.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _check.SalesTaxCodeRef_FullName)

                            sFields = sFields & ",SalesTaxCodeRef_FullName"
                            sValues = sValues & ",@SalesTaxCodeRef_FullName"
                        End If

                        ' ExternalGUID is bound as text, with no parsing or format check here.
                        If _check.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _check.ExternalGUID)

                            sFields = sFields & ",ExternalGUID"
                            sValues = sValues & ",@ExternalGUID"
                        End If

                        ' UserData is the last column block, so sFields and sValues end with it
                        ' whenever it is set.
                        If _check.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _check.UserData)

                            sFields = sFields & ",UserData"
                            sValues = sValues & ",@UserData"
                        End If

                        ' With only TxnID and Amount set, this gives "INSERT INTO `check` (
                        ' TxnID,Amount ) VALUES ( @TxnID,@Amount )". The field and value lists
                        ' must stay in step, one name and one parameter per block.
                        sSQLCmdInsert = sSQLCmdInsert & sFields & " ) VALUES ( " & sValues & " )"

                        'execute sql statement
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' sSQLCmdInsert keeps this INSERT text until the first child statement
                        ' overwrites it, which is why the Catch log shows the last statement
                        ' built.
                        .CommandText = sSQLCmdInsert
                    End With
                    ' gRowsAdded is only incremented after a successful insert.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed after the insert, and the next check builds its own
                    ' command.
                    commandMySQL.Dispose()

                    'New record inserted
                    gRowsAdded += 1
                End If


                'count total records
                totalLinkedTxn += _check.linkedTxnList.Count
                ' The counts are read from the check's child lists as they stand. Nothing in the
                ' first loop changes those lists.
                totalExpenseLineRet += _check.expenseLineRetList.Count
                totalItemLineRet += _check.itemLineRetList.Count
                ' totalItemGroupLineRet is the group line count over all written checks. The group
                ' pass below uses it as its progress denominator.
                totalItemGroupLineRet += _check.itemGroupLineRetList.Count

                ' Progress counts rows added plus rows updated against gtotalRecord, and a check
                ' that throws does not advance it. For example, if 1 of 10 checks fails, progress
                ' ends at 9 of 10.
                RaiseEvent RecordEvent(gRowsAdded + gRowsUpdated, gtotalRecord)

            Catch ex As Exception
                ' The logged SQL is the text of sSQLCmdInsert as it stood when the exception was
                ' thrown. Parameter values are not part of it.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _check.TxnID & ". " & sSQLCmdInsert & " " & ex.Message, gMyName, False)
                ' NewError receives TableNameQB and the check's TxnID, while the fuller text with
                ' the failing SQL goes only to the log above.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, _check.TxnID)
            End Try

        Next

        ' The child passes run in a fixed order: linked transactions, expense lines, item lines,
        ' then item group lines together with their nested item lines.
        If gSupportSubTablesPopulate = True Then

            '=====================linkedtxnret=====================
            For Each _check In _checkList

                ' A check with an empty list is skipped entirely, including the delete, so any
                ' linkedtxnret rows already stored for it stay in place.
                If _check.linkedTxnList.Count > 0 Then

                    'check for cancel
                    If gCancel = True Then
                        ' In the child passes, cancel is tested only for checks that have rows in
                        ' this list. All main rows are written by now, so stopping here leaves
                        ' earlier checks with rebuilt child rows and later checks with the child
                        ' rows already stored.
                        RaiseEvent CancelEvent()
                        ' Exit Sub here also skips every later pass, so a cancel during linked
                        ' transactions leaves expense, item and group rows untouched for all
                        ' checks.
                        Exit Sub
                    End If

                    'delete existing child record
                    DeleteChildRecordFromDB("linkedtxnret", _check.TxnID)

                    'child record
                    RaiseEvent ChildTableEvent("LinkedTxn")
                    ' The table and status events are raised once for each check that has linked
                    ' transactions, not once for the whole pass.
                    RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                    ' The index restarts for each check and counts only that check's rows.
                    Dim iChildRecordIndex As Long = 0

                    For Each _childObj In _check.linkedTxnList

                        ' Each child row has its own Try, so a bad row is logged and skipped while
                        ' the remaining rows of the same check are still inserted.
                        Try

                            ' The index is increased before the insert runs, so a row that fails
                            ' still moves progress on by one.
                            iChildRecordIndex += 1
                            ' The event reports the row's position within this check against the
                            ' running total computed in the first loop.
                            RaiseEvent ChildRecordEvent(iChildRecordIndex, totalLinkedTxn)

                            ' Resetting both lists here keeps the previous row's columns out of
                            ' this statement.
                            sFields = ""
                            sValues = ""

                            ' The child table names are not reserved words, so unlike `check` they
                            ' are used without backticks.
                            sSQLCmdInsert = "INSERT INTO linkedtxnret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnID is the only linked transaction fragment without a leading
                                ' comma.
                                If _childObj.TxnID <> "" Then

                                    ' The linked transaction's own TxnID is stored here. It is a
                                    ' different value from the parent check's TxnID passed to the
                                    ' delete above.
                                    .Parameters.AddWithValue("@TxnID", _childObj.TxnID)

                                    sFields = sFields & "TxnID"
                                    sValues = sValues & "@TxnID"
                                End If
                                ' TxnType, and LinkType below, are bound as text without any check
                                ' of their values.
                                If _childObj.TxnType <> "" Then

                                    .Parameters.AddWithValue("@TxnType", _childObj.TxnType)

                                    sFields = sFields & ",TxnType"
                                    sValues = sValues & ",@TxnType"
                                End If
                                If _childObj.TxnDate <> "" Then

                                    ' A TxnDate that Convert.ToDateTime cannot parse fails this
                                    ' linked row only.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_childObj.TxnDate))

                                    sFields = sFields & ",TxnDate"
                                    sValues = sValues & ",@TxnDate"
                                End If
                                If _childObj.RefNumber <> "" Then

                                    .Parameters.AddWithValue("@RefNumber", _childObj.RefNumber)

                                    sFields = sFields & ",RefNumber"
                                    sValues = sValues & ",@RefNumber"
                                End If
                                If _childObj.LinkType <> "" Then

                                    .Parameters.AddWithValue("@LinkType", _childObj.LinkType)

                                    sFields = sFields & ",LinkType"
                                    sValues = sValues & ",@LinkType"
                                End If
                                If _childObj.Amount <> "" Then

                                    ' A linked transaction amount that cannot be parsed as a
                                    ' decimal skips that row only.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_childObj.Amount))

                                    sFields = sFields & ",Amount"
                                    sValues = sValues & ",@Amount"
                                End If
                                ' PARENT_IDKEY comes from the child object as it stands. This
                                ' method does not fill it from the check's TxnID.
                                If _childObj.PARENT_IDKEY <> "" Then

                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childObj.PARENT_IDKEY)

                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 marks an unset value, and the column is then left
                                ' out of the INSERT.
                                If _childObj.SeqNum <> -1 Then

                                    ' SeqNum is sent as its string form, and MySQL converts it to
                                    ' the column's type.
                                    .Parameters.AddWithValue("@SeqNum", _childObj.SeqNum.ToString)

                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",@SeqNum"
                                End If

                                ' With TxnID, LinkType and SeqNum set, the text reads "INSERT INTO
                                ' linkedtxnret ( TxnID,LinkType,SeqNum ) VALUES (
                                ' @TxnID,@LinkType,@SeqNum )".
                                sSQLCmdInsert = sSQLCmdInsert & sFields & " ) VALUES ( " & sValues & " )"

                                'execute sql statement
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmdInsert
                            End With
                            ' Each linked row is inserted as its own statement on oConnMySQL, so
                            ' rows written before a failure stay written.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Catch ex As Exception
                            ' The log names the linked transaction's TxnID, not the check's, and
                            ' includes the INSERT text as built for this row.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _childObj.TxnID & ". " & sSQLCmdInsert & " " & ex.Message, gMyName, False)
                            ' NewError records the failure under "LinkedTxn", the same name the
                            ' table event uses, not under the SQL table name.
                            NewError("LinkedTxn", "Populating MySQL server db", ex.Message, _childObj.TxnID)
                        End Try
                    Next

                    ' An empty name tells listeners that this check's child rows are finished.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

            '=====================expenselineret=====================
            For Each _check In _checkList

                ' A check with no expense lines is skipped, delete included, so its stored
                ' expenselineret rows stay.
                If _check.expenseLineRetList.Count > 0 Then

                    'check for cancel
                    If gCancel = True Then
                        ' A cancel in the expense pass leaves all linked transaction rows from the
                        ' previous pass in place.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'delete existing child record
                    DeleteChildRecordFromDB("expenselineret", _check.TxnID)

                    'child record
                    RaiseEvent ChildTableEvent("ExpenseLineRet")
                    ' One status event is raised for each check that has expense lines.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' The index restarts at 0 for each check. For checks with 3 and 2 expense
                    ' lines, the events read 1 to 3 and then 1 to 2, both against a total of 5.
                    Dim iChildRecordIndex As Long = 0

                    For Each _childObj In _check.expenseLineRetList

                        ' Each expense line has its own Try, so one bad line is logged and the
                        ' rest are still inserted.
                        Try

                            ' As in the linked pass, incrementing first means a failed line still
                            ' counts as progress.
                            iChildRecordIndex += 1
                            ' The expense line total is used as the denominator for this progress
                            ' event.
                            RaiseEvent ChildRecordEvent(iChildRecordIndex, totalExpenseLineRet)

                            sFields = ""
                            sValues = ""

                            ' Expense lines go into expenselineret, which was cleared for this
                            ' check just before the loop.
                            sSQLCmdInsert = "INSERT INTO expenselineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only expense line fragment without a leading
                                ' comma.
                                If _childObj.TxnLineID <> "" Then

                                    ' TxnLineID is written first and without a leading comma. The
                                    ' other fragments rely on it to start the list.
                                    .Parameters.AddWithValue("@TxnLineID", _childObj.TxnLineID)

                                    sFields = sFields & "TxnLineID"
                                    sValues = sValues & "@TxnLineID"
                                End If
                                ' The account reference, like every expense line field, is written
                                ' only when non-empty. The child inserts never bind DBNull.
                                If _childObj.AccountRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@AccountRef_ListID", _childObj.AccountRef_ListID)

                                    sFields = sFields & ",AccountRef_ListID"
                                    sValues = sValues & ",@AccountRef_ListID"
                                End If
                                If _childObj.AccountRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@AccountRef_FullName", _childObj.AccountRef_FullName)

                                    sFields = sFields & ",AccountRef_FullName"
                                    sValues = sValues & ",@AccountRef_FullName"
                                End If
                                If _childObj.Amount <> "" Then

                                    ' Amount is the only expense line field parsed into a number.
                                    ' Every other field, SeqNum included, is bound as text.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_childObj.Amount))

                                    sFields = sFields & ",Amount"
                                    sValues = sValues & ",@Amount"
                                End If
                                If _childObj.Memo <> "" Then

                                    .Parameters.AddWithValue("@Memo", _childObj.Memo)

                                    sFields = sFields & ",Memo"
                                    sValues = sValues & ",@Memo"
                                End If
                                ' The customer and class references each add an ID column and a
                                ' name column independently.
                                If _childObj.CustomerRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@CustomerRef_ListID", _childObj.CustomerRef_ListID)

                                    sFields = sFields & ",CustomerRef_ListID"
                                    sValues = sValues & ",@CustomerRef_ListID"
                                End If
                                If _childObj.CustomerRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@CustomerRef_FullName", _childObj.CustomerRef_FullName)

                                    sFields = sFields & ",CustomerRef_FullName"
                                    sValues = sValues & ",@CustomerRef_FullName"
                                End If
                                If _childObj.ClassRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@ClassRef_ListID", _childObj.ClassRef_ListID)

                                    sFields = sFields & ",ClassRef_ListID"
                                    sValues = sValues & ",@ClassRef_ListID"
                                End If
                                If _childObj.ClassRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@ClassRef_FullName", _childObj.ClassRef_FullName)

                                    sFields = sFields & ",ClassRef_FullName"
                                    sValues = sValues & ",@ClassRef_FullName"
                                End If
                                If _childObj.SalesTaxCodeRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _childObj.SalesTaxCodeRef_ListID)

                                    sFields = sFields & ",SalesTaxCodeRef_ListID"
                                    sValues = sValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If _childObj.SalesTaxCodeRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _childObj.SalesTaxCodeRef_FullName)

                                    sFields = sFields & ",SalesTaxCodeRef_FullName"
                                    sValues = sValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored as the text it arrives with.
                                If _childObj.BillableStatus <> "" Then

                                    .Parameters.AddWithValue("@BillableStatus", _childObj.BillableStatus)

                                    sFields = sFields & ",BillableStatus"
                                    sValues = sValues & ",@BillableStatus"
                                End If
                                If _childObj.SalesRepRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _childObj.SalesRepRef_ListID)

                                    sFields = sFields & ",SalesRepRef_ListID"
                                    sValues = sValues & ",@SalesRepRef_ListID"
                                End If
                                If _childObj.SalesRepRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _childObj.SalesRepRef_FullName)

                                    sFields = sFields & ",SalesRepRef_FullName"
                                    sValues = sValues & ",@SalesRepRef_FullName"
                                End If
                                ' The fifteen custom fields share one pattern: each adds its
                                ' column and parameter only when it holds text. A line with only
                                ' CustomField3 set names just that custom column.
                                If _childObj.CustomField1 <> "" Then

                                    .Parameters.AddWithValue("@CustomField1", _childObj.CustomField1)

                                    sFields = sFields & ",CustomField1"
                                    sValues = sValues & ",@CustomField1"
                                End If
                                If _childObj.CustomField2 <> "" Then

                                    .Parameters.AddWithValue("@CustomField2", _childObj.CustomField2)

                                    sFields = sFields & ",CustomField2"
                                    sValues = sValues & ",@CustomField2"
                                End If
                                If _childObj.CustomField3 <> "" Then

                                    .Parameters.AddWithValue("@CustomField3", _childObj.CustomField3)

                                    sFields = sFields & ",CustomField3"
                                    sValues = sValues & ",@CustomField3"
                                End If
                                If _childObj.CustomField4 <> "" Then

                                    .Parameters.AddWithValue("@CustomField4", _childObj.CustomField4)

                                    sFields = sFields & ",CustomField4"
                                    sValues = sValues & ",@CustomField4"
                                End If
                                If _childObj.CustomField5 <> "" Then

                                    .Parameters.AddWithValue("@CustomField5", _childObj.CustomField5)

                                    sFields = sFields & ",CustomField5"
                                    sValues = sValues & ",@CustomField5"
                                End If
                                If _childObj.CustomField6 <> "" Then

                                    .Parameters.AddWithValue("@CustomField6", _childObj.CustomField6)

                                    sFields = sFields & ",CustomField6"
                                    sValues = sValues & ",@CustomField6"
                                End If
                                If _childObj.CustomField7 <> "" Then

                                    .Parameters.AddWithValue("@CustomField7", _childObj.CustomField7)

                                    sFields = sFields & ",CustomField7"
                                    sValues = sValues & ",@CustomField7"
                                End If
                                If _childObj.CustomField8 <> "" Then

                                    .Parameters.AddWithValue("@CustomField8", _childObj.CustomField8)

                                    sFields = sFields & ",CustomField8"
                                    sValues = sValues & ",@CustomField8"
                                End If
                                If _childObj.CustomField9 <> "" Then

                                    .Parameters.AddWithValue("@CustomField9", _childObj.CustomField9)

                                    sFields = sFields & ",CustomField9"
                                    sValues = sValues & ",@CustomField9"
                                End If
                                If _childObj.CustomField10 <> "" Then

                                    .Parameters.AddWithValue("@CustomField10", _childObj.CustomField10)

                                    sFields = sFields & ",CustomField10"
                                    sValues = sValues & ",@CustomField10"
                                End If
                                If _childObj.CustomField11 <> "" Then

                                    .Parameters.AddWithValue("@CustomField11", _childObj.CustomField11)

                                    sFields = sFields & ",CustomField11"
                                    sValues = sValues & ",@CustomField11"
                                End If
                                If _childObj.CustomField12 <> "" Then

                                    .Parameters.AddWithValue("@CustomField12", _childObj.CustomField12)

                                    sFields = sFields & ",CustomField12"
                                    sValues = sValues & ",@CustomField12"
                                End If
                                If _childObj.CustomField13 <> "" Then

                                    .Parameters.AddWithValue("@CustomField13", _childObj.CustomField13)

                                    sFields = sFields & ",CustomField13"
                                    sValues = sValues & ",@CustomField13"
                                End If
                                If _childObj.CustomField14 <> "" Then

                                    .Parameters.AddWithValue("@CustomField14", _childObj.CustomField14)

                                    sFields = sFields & ",CustomField14"
                                    sValues = sValues & ",@CustomField14"
                                End If
                                If _childObj.CustomField15 <> "" Then

                                    .Parameters.AddWithValue("@CustomField15", _childObj.CustomField15)

                                    sFields = sFields & ",CustomField15"
                                    sValues = sValues & ",@CustomField15"
                                End If
                                ' The expense line carries its own PARENT_IDKEY, bound as text
                                ' when present.
                                If _childObj.PARENT_IDKEY <> "" Then

                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childObj.PARENT_IDKEY)

                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",@PARENT_IDKEY"
                                End If
                                ' As with linked transactions, a SeqNum of -1 leaves the column
                                ' out.
                                If _childObj.SeqNum <> -1 Then

                                    ' SeqNum is converted to text for binding. For example, a
                                    ' SeqNum of 0 is written as "0", and only -1 is treated as
                                    ' unset.
                                    .Parameters.AddWithValue("@SeqNum", _childObj.SeqNum.ToString)

                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",@SeqNum"
                                End If

                                ' The expense statement is assembled only after all blocks have
                                ' run, so the field and value lists are complete when they are
                                ' joined.
                                sSQLCmdInsert = sSQLCmdInsert & sFields & " ) VALUES ( " & sValues & " )"

                                'execute sql statement
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmdInsert
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Catch ex As Exception
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & _childObj.TxnLineID & ". " & sSQLCmdInsert & " " & ex.Message, gMyName, False)
                            ' The expense line error is recorded with an empty ID, and the line's
                            ' TxnLineID appears only in the log entry above.
                            NewError("ExpenseLineRet", "Populating MySQL server db", ex.Message, "")
                        End Try
                    Next

                    ' An empty name closes the expense line table for this check.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

            '=====================itemlineret=====================
            For Each _check In _checkList

                ' A check with no item lines is skipped, delete included, so its stored
                ' itemlineret rows stay.
                If _check.itemLineRetList.Count > 0 Then

                    'check for cancel
                    If gCancel = True Then
                        ' A cancel here leaves linked and expense rows already written for every
                        ' check that had them.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'delete existing child record
                    DeleteChildRecordFromDB("itemlineret", _check.TxnID)

                    'child record
                    RaiseEvent ChildTableEvent("ItemLineRet")
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim iChildRecordIndex As Long = 0

                    For Each _childObj In _check.itemLineRetList

                        ' Each item line has its own Try, so one failing line does not stop the
                        ' others.
                        Try

                            ' Incrementing before the insert keeps progress moving past a failing
                            ' item line.
                            iChildRecordIndex += 1
                            ' The item line total counts only lines held directly by checks, not
                            ' lines nested in groups.
                            RaiseEvent ChildRecordEvent(iChildRecordIndex, totalItemLineRet)

                            sFields = ""
                            sValues = ""

                            ' A check's direct item lines go into itemlineret. Lines nested in
                            ' groups go into the same table later, in the group pass.
                            sSQLCmdInsert = "INSERT INTO itemlineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only item line fragment without a leading
                                ' comma.
                                If _childObj.TxnLineID <> "" Then

                                    .Parameters.AddWithValue("@TxnLineID", _childObj.TxnLineID)

                                    sFields = sFields & "TxnLineID"
                                    sValues = sValues & "@TxnLineID"
                                End If
                                ' The item reference, sales rep, site and site location each add
                                ' an ID column and a name column independently.
                                If _childObj.ItemRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@ItemRef_ListID", _childObj.ItemRef_ListID)

                                    sFields = sFields & ",ItemRef_ListID"
                                    sValues = sValues & ",@ItemRef_ListID"
                                End If
                                If _childObj.ItemRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@ItemRef_FullName", _childObj.ItemRef_FullName)

                                    sFields = sFields & ",ItemRef_FullName"
                                    sValues = sValues & ",@ItemRef_FullName"
                                End If
                                If _childObj.SalesRepRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@SalesRepRef_ListID", _childObj.SalesRepRef_ListID)

                                    sFields = sFields & ",SalesRepRef_ListID"
                                    sValues = sValues & ",@SalesRepRef_ListID"
                                End If
                                If _childObj.SalesRepRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@SalesRepRef_FullName", _childObj.SalesRepRef_FullName)

                                    sFields = sFields & ",SalesRepRef_FullName"
                                    sValues = sValues & ",@SalesRepRef_FullName"
                                End If
                                If _childObj.InvSiteRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _childObj.InvSiteRef_ListID)

                                    sFields = sFields & ",InvSiteRef_ListID"
                                    sValues = sValues & ",@InvSiteRef_ListID"
                                End If
                                If _childObj.InvSiteRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _childObj.InvSiteRef_FullName)

                                    sFields = sFields & ",InvSiteRef_FullName"
                                    sValues = sValues & ",@InvSiteRef_FullName"
                                End If
                                If _childObj.InvSiteLocRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _childObj.InvSiteLocRef_ListID)

                                    sFields = sFields & ",InvSiteLocRef_ListID"
                                    sValues = sValues & ",@InvSiteLocRef_ListID"
                                End If
                                If _childObj.InvSiteLocRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _childObj.InvSiteLocRef_FullName)

                                    sFields = sFields & ",InvSiteLocRef_FullName"
                                    sValues = sValues & ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are bound as text and written only
                                ' when present.
                                If _childObj.SerialNumber <> "" Then

                                    .Parameters.AddWithValue("@SerialNumber", _childObj.SerialNumber)

                                    sFields = sFields & ",SerialNumber"
                                    sValues = sValues & ",@SerialNumber"
                                End If
                                If _childObj.LotNumber <> "" Then

                                    .Parameters.AddWithValue("@LotNumber", _childObj.LotNumber)

                                    sFields = sFields & ",LotNumber"
                                    sValues = sValues & ",@LotNumber"
                                End If
                                ' The Desc property is written to the Description column through
                                ' the @Description parameter.
                                If _childObj.Desc <> "" Then

                                    .Parameters.AddWithValue("@Description", _childObj.Desc)

                                    sFields = sFields & ",Description"
                                    sValues = sValues & ",@Description"
                                End If
                                If _childObj.Quantity <> "" Then

                                    ' A quantity that cannot be parsed as a decimal throws and
                                    ' skips this item line only.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_childObj.Quantity))

                                    sFields = sFields & ",Quantity"
                                    sValues = sValues & ",@Quantity"
                                End If
                                ' UnitOfMeasure and the override set reference are text columns
                                ' with no parsing.
                                If _childObj.UnitOfMeasure <> "" Then

                                    .Parameters.AddWithValue("@UnitOfMeasure", _childObj.UnitOfMeasure)

                                    sFields = sFields & ",UnitOfMeasure"
                                    sValues = sValues & ",@UnitOfMeasure"
                                End If
                                If _childObj.OverrideUOMSetRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _childObj.OverrideUOMSetRef_ListID)

                                    sFields = sFields & ",OverrideUOMSetRef_ListID"
                                    sValues = sValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If _childObj.OverrideUOMSetRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _childObj.OverrideUOMSetRef_FullName)

                                    sFields = sFields & ",OverrideUOMSetRef_FullName"
                                    sValues = sValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Cost and Amount are each parsed with Convert.ToDecimal. If
                                ' either fails, the item line is skipped.
                                If _childObj.Cost <> "" Then

                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_childObj.Cost))

                                    sFields = sFields & ",Cost"
                                    sValues = sValues & ",@Cost"
                                End If
                                If _childObj.Amount <> "" Then

                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_childObj.Amount))

                                    sFields = sFields & ",Amount"
                                    sValues = sValues & ",@Amount"
                                End If
                                If _childObj.CustomerRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@CustomerRef_ListID", _childObj.CustomerRef_ListID)

                                    sFields = sFields & ",CustomerRef_ListID"
                                    sValues = sValues & ",@CustomerRef_ListID"
                                End If
                                If _childObj.CustomerRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@CustomerRef_FullName", _childObj.CustomerRef_FullName)

                                    sFields = sFields & ",CustomerRef_FullName"
                                    sValues = sValues & ",@CustomerRef_FullName"
                                End If
                                If _childObj.ClassRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@ClassRef_ListID", _childObj.ClassRef_ListID)

                                    sFields = sFields & ",ClassRef_ListID"
                                    sValues = sValues & ",@ClassRef_ListID"
                                End If
                                If _childObj.ClassRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@ClassRef_FullName", _childObj.ClassRef_FullName)

                                    sFields = sFields & ",ClassRef_FullName"
                                    sValues = sValues & ",@ClassRef_FullName"
                                End If
                                If _childObj.SalesTaxCodeRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _childObj.SalesTaxCodeRef_ListID)

                                    sFields = sFields & ",SalesTaxCodeRef_ListID"
                                    sValues = sValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If _childObj.SalesTaxCodeRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _childObj.SalesTaxCodeRef_FullName)

                                    sFields = sFields & ",SalesTaxCodeRef_FullName"
                                    sValues = sValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                If _childObj.BillableStatus <> "" Then

                                    .Parameters.AddWithValue("@BillableStatus", _childObj.BillableStatus)

                                    sFields = sFields & ",BillableStatus"
                                    sValues = sValues & ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as text on the item
                                ' line row.
                                If _childObj.LinkedTxnID <> "" Then

                                    .Parameters.AddWithValue("@LinkedTxnID", _childObj.LinkedTxnID)

                                    sFields = sFields & ",LinkedTxnID"
                                    sValues = sValues & ",@LinkedTxnID"
                                End If
                                If _childObj.LinkedTxnLineID <> "" Then

                                    .Parameters.AddWithValue("@LinkedTxnLineID", _childObj.LinkedTxnLineID)

                                    sFields = sFields & ",LinkedTxnLineID"
                                    sValues = sValues & ",@LinkedTxnLineID"
                                End If
                                ' Custom fields on item lines follow the same rule as on expense
                                ' lines: text only, and skipped when empty.
                                If _childObj.CustomField1 <> "" Then

                                    .Parameters.AddWithValue("@CustomField1", _childObj.CustomField1)

                                    sFields = sFields & ",CustomField1"
                                    sValues = sValues & ",@CustomField1"
                                End If
                                If _childObj.CustomField2 <> "" Then

                                    .Parameters.AddWithValue("@CustomField2", _childObj.CustomField2)

                                    sFields = sFields & ",CustomField2"
                                    sValues = sValues & ",@CustomField2"
                                End If
                                If _childObj.CustomField3 <> "" Then

                                    .Parameters.AddWithValue("@CustomField3", _childObj.CustomField3)

                                    sFields = sFields & ",CustomField3"
                                    sValues = sValues & ",@CustomField3"
                                End If
                                If _childObj.CustomField4 <> "" Then

                                    .Parameters.AddWithValue("@CustomField4", _childObj.CustomField4)

                                    sFields = sFields & ",CustomField4"
                                    sValues = sValues & ",@CustomField4"
                                End If
                                If _childObj.CustomField5 <> "" Then

                                    .Parameters.AddWithValue("@CustomField5", _childObj.CustomField5)

                                    sFields = sFields & ",CustomField5"
                                    sValues = sValues & ",@CustomField5"
                                End If
                                If _childObj.CustomField6 <> "" Then

                                    .Parameters.AddWithValue("@CustomField6", _childObj.CustomField6)

                                    sFields = sFields & ",CustomField6"
                                    sValues = sValues & ",@CustomField6"
                                End If
                                If _childObj.CustomField7 <> "" Then

                                    .Parameters.AddWithValue("@CustomField7", _childObj.CustomField7)

                                    sFields = sFields & ",CustomField7"
                                    sValues = sValues & ",@CustomField7"
                                End If
                                If _childObj.CustomField8 <> "" Then

                                    .Parameters.AddWithValue("@CustomField8", _childObj.CustomField8)

                                    sFields = sFields & ",CustomField8"
                                    sValues = sValues & ",@CustomField8"
                                End If
                                If _childObj.CustomField9 <> "" Then

                                    .Parameters.AddWithValue("@CustomField9", _childObj.CustomField9)

                                    sFields = sFields & ",CustomField9"
                                    sValues = sValues & ",@CustomField9"
                                End If
                                If _childObj.CustomField10 <> "" Then

                                    .Parameters.AddWithValue("@CustomField10", _childObj.CustomField10)

                                    sFields = sFields & ",CustomField10"
                                    sValues = sValues & ",@CustomField10"
                                End If
                                If _childObj.CustomField11 <> "" Then

                                    .Parameters.AddWithValue("@CustomField11", _childObj.CustomField11)

                                    sFields = sFields & ",CustomField11"
                                    sValues = sValues & ",@CustomField11"
                                End If
                                If _childObj.CustomField12 <> "" Then

                                    .Parameters.AddWithValue("@CustomField12", _childObj.CustomField12)

                                    sFields = sFields & ",CustomField12"
                                    sValues = sValues & ",@CustomField12"
                                End If
                                If _childObj.CustomField13 <> "" Then

                                    .Parameters.AddWithValue("@CustomField13", _childObj.CustomField13)

                                    sFields = sFields & ",CustomField13"
                                    sValues = sValues & ",@CustomField13"
                                End If
                                If _childObj.CustomField14 <> "" Then

                                    .Parameters.AddWithValue("@CustomField14", _childObj.CustomField14)

                                    sFields = sFields & ",CustomField14"
                                    sValues = sValues & ",@CustomField14"
                                End If
                                If _childObj.CustomField15 <> "" Then

                                    .Parameters.AddWithValue("@CustomField15", _childObj.CustomField15)

                                    sFields = sFields & ",CustomField15"
                                    sValues = sValues & ",@CustomField15"
                                End If
                                ' An item line's PARENT_IDKEY comes from the object and is written
                                ' only when present.
                                If _childObj.PARENT_IDKEY <> "" Then

                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childObj.PARENT_IDKEY)

                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when non-empty, and the column
                                ' is otherwise left to its default.
                                If _childObj.GroupPARENT_IDKEY <> "" Then

                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _childObj.GroupPARENT_IDKEY)

                                    sFields = sFields & ",GroupPARENT_IDKEY"
                                    sValues = sValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out of the item line row.
                                If _childObj.SeqNum <> -1 Then

                                    .Parameters.AddWithValue("@SeqNum", _childObj.SeqNum.ToString)

                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",@SeqNum"
                                End If

                                ' The statement lists only the columns that have values, so two
                                ' item lines of the same check can produce INSERTs with different
                                ' column lists.
                                sSQLCmdInsert = sSQLCmdInsert & sFields & " ) VALUES ( " & sValues & " )"

                                'execute sql statement
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmdInsert
                            End With
                            ' Each item line runs as its own command, so earlier lines of the same
                            ' check stay written when a later one fails.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Catch ex As Exception
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & _childObj.TxnLineID & ". " & sSQLCmdInsert & " " & ex.Message, gMyName, False)
                            ' Item line errors are recorded under "ItemLineRet" with the line's
                            ' TxnLineID. Expense line errors pass an empty ID instead.
                            NewError("ItemLineRet", "Populating MySQL server db", ex.Message, _childObj.TxnLineID)
                        End Try
                    Next

                    ' An empty name closes the item line table for this check.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

            '=====================itemgrouplineret=====================
            For Each _check In _checkList

                ' A check with no item group lines is skipped, delete included, so its stored
                ' itemgrouplineret rows stay.
                If _check.itemGroupLineRetList.Count > 0 Then

                    'check for cancel
                    If gCancel = True Then
                        ' This is the last point where cancel is tested. Once the group pass
                        ' starts on a check, that check's group lines and nested lines run to the
                        ' end.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    'delete existing child record
                    DeleteChildRecordFromDB("itemgrouplineret", _check.TxnID)

                    'child record
                    RaiseEvent ChildTableEvent("ItemGroupLine")
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    ' The index counts group lines only, and nested item lines do not advance it.
                    Dim iChildRecordIndex As Long = 0

                    For Each _childObj In _check.itemGroupLineRetList

                        ' A single Try covers the group line and all its nested item lines, so a
                        ' failure anywhere stops the remaining work for that group line only.
                        Try

                            ' The index is increased before the group insert, so a group line that
                            ' fails, in its own insert or in any nested line, still counts once.
                            iChildRecordIndex += 1
                            ' totalItemGroupLineRet counts group lines only, and their nested item
                            ' lines are not part of it.
                            RaiseEvent ChildRecordEvent(iChildRecordIndex, totalItemGroupLineRet)

                            sFields = ""
                            sValues = ""

                            ' The group row itself goes into itemgrouplineret, and its nested item
                            ' lines are written after it.
                            sSQLCmdInsert = "INSERT INTO itemgrouplineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only group line fragment without a leading
                                ' comma.
                                If _childObj.TxnLineID <> "" Then

                                    .Parameters.AddWithValue("@TxnLineID", _childObj.TxnLineID)

                                    sFields = sFields & "TxnLineID"
                                    sValues = sValues & "@TxnLineID"
                                End If
                                If _childObj.ItemRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@ItemRef_ListID", _childObj.ItemRef_ListID)

                                    sFields = sFields & ",ItemRef_ListID"
                                    sValues = sValues & ",@ItemRef_ListID"
                                End If
                                If _childObj.ItemRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@ItemRef_FullName", _childObj.ItemRef_FullName)

                                    sFields = sFields & ",ItemRef_FullName"
                                    sValues = sValues & ",@ItemRef_FullName"
                                End If
                                ' The ItemGroupRef fields belong only to group lines and are bound
                                ' as text.
                                If _childObj.ItemGroupRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _childObj.ItemGroupRef_ListID)

                                    sFields = sFields & ",ItemGroupRef_ListID"
                                    sValues = sValues & ",@ItemGroupRef_ListID"
                                End If
                                If _childObj.ItemGroupRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _childObj.ItemGroupRef_FullName)

                                    sFields = sFields & ",ItemGroupRef_FullName"
                                    sValues = sValues & ",@ItemGroupRef_FullName"
                                End If
                                ' The Desc property maps to the Description column here too.
                                If _childObj.Desc <> "" Then

                                    .Parameters.AddWithValue("@Description", _childObj.Desc)

                                    sFields = sFields & ",Description"
                                    sValues = sValues & ",@Description"
                                End If
                                ' Quantity is parsed as a decimal on group lines too.
                                If _childObj.Quantity <> "" Then

                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_childObj.Quantity))

                                    sFields = sFields & ",Quantity"
                                    sValues = sValues & ",@Quantity"
                                End If
                                If _childObj.UnitOfMeasure <> "" Then

                                    .Parameters.AddWithValue("@UnitOfMeasure", _childObj.UnitOfMeasure)

                                    sFields = sFields & ",UnitOfMeasure"
                                    sValues = sValues & ",@UnitOfMeasure"
                                End If
                                If _childObj.OverrideUOMSetRef_ListID <> "" Then

                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _childObj.OverrideUOMSetRef_ListID)

                                    sFields = sFields & ",OverrideUOMSetRef_ListID"
                                    sValues = sValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If _childObj.OverrideUOMSetRef_FullName <> "" Then

                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _childObj.OverrideUOMSetRef_FullName)

                                    sFields = sFields & ",OverrideUOMSetRef_FullName"
                                    sValues = sValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                If _childObj.TotalAmount <> "" Then

                                    ' TotalAmount is parsed as a decimal, and text that fails to
                                    ' parse skips this group line together with its nested lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_childObj.TotalAmount))

                                    sFields = sFields & ",TotalAmount"
                                    sValues = sValues & ",@TotalAmount"
                                End If
                                ' Group lines carry the same fifteen custom fields as item lines,
                                ' stored in itemgrouplineret.
                                If _childObj.CustomField1 <> "" Then

                                    .Parameters.AddWithValue("@CustomField1", _childObj.CustomField1)

                                    sFields = sFields & ",CustomField1"
                                    sValues = sValues & ",@CustomField1"
                                End If
                                If _childObj.CustomField2 <> "" Then

                                    .Parameters.AddWithValue("@CustomField2", _childObj.CustomField2)

                                    sFields = sFields & ",CustomField2"
                                    sValues = sValues & ",@CustomField2"
                                End If
                                If _childObj.CustomField3 <> "" Then

                                    .Parameters.AddWithValue("@CustomField3", _childObj.CustomField3)

                                    sFields = sFields & ",CustomField3"
                                    sValues = sValues & ",@CustomField3"
                                End If
                                If _childObj.CustomField4 <> "" Then

                                    .Parameters.AddWithValue("@CustomField4", _childObj.CustomField4)

                                    sFields = sFields & ",CustomField4"
                                    sValues = sValues & ",@CustomField4"
                                End If
                                If _childObj.CustomField5 <> "" Then

                                    .Parameters.AddWithValue("@CustomField5", _childObj.CustomField5)

                                    sFields = sFields & ",CustomField5"
                                    sValues = sValues & ",@CustomField5"
                                End If
                                If _childObj.CustomField6 <> "" Then

                                    .Parameters.AddWithValue("@CustomField6", _childObj.CustomField6)

                                    sFields = sFields & ",CustomField6"
                                    sValues = sValues & ",@CustomField6"
                                End If
                                If _childObj.CustomField7 <> "" Then

                                    .Parameters.AddWithValue("@CustomField7", _childObj.CustomField7)

                                    sFields = sFields & ",CustomField7"
                                    sValues = sValues & ",@CustomField7"
                                End If
                                If _childObj.CustomField8 <> "" Then

                                    .Parameters.AddWithValue("@CustomField8", _childObj.CustomField8)

                                    sFields = sFields & ",CustomField8"
                                    sValues = sValues & ",@CustomField8"
                                End If
                                If _childObj.CustomField9 <> "" Then

                                    .Parameters.AddWithValue("@CustomField9", _childObj.CustomField9)

                                    sFields = sFields & ",CustomField9"
                                    sValues = sValues & ",@CustomField9"
                                End If
                                If _childObj.CustomField10 <> "" Then

                                    .Parameters.AddWithValue("@CustomField10", _childObj.CustomField10)

                                    sFields = sFields & ",CustomField10"
                                    sValues = sValues & ",@CustomField10"
                                End If
                                If _childObj.CustomField11 <> "" Then

                                    .Parameters.AddWithValue("@CustomField11", _childObj.CustomField11)

                                    sFields = sFields & ",CustomField11"
                                    sValues = sValues & ",@CustomField11"
                                End If
                                If _childObj.CustomField12 <> "" Then

                                    .Parameters.AddWithValue("@CustomField12", _childObj.CustomField12)

                                    sFields = sFields & ",CustomField12"
                                    sValues = sValues & ",@CustomField12"
                                End If
                                If _childObj.CustomField13 <> "" Then

                                    .Parameters.AddWithValue("@CustomField13", _childObj.CustomField13)

                                    sFields = sFields & ",CustomField13"
                                    sValues = sValues & ",@CustomField13"
                                End If
                                If _childObj.CustomField14 <> "" Then

                                    .Parameters.AddWithValue("@CustomField14", _childObj.CustomField14)

                                    sFields = sFields & ",CustomField14"
                                    sValues = sValues & ",@CustomField14"
                                End If
                                If _childObj.CustomField15 <> "" Then

                                    .Parameters.AddWithValue("@CustomField15", _childObj.CustomField15)

                                    sFields = sFields & ",CustomField15"
                                    sValues = sValues & ",@CustomField15"
                                End If
                                ' The group line's PARENT_IDKEY comes from the object and is not
                                ' set from the check here.
                                If _childObj.PARENT_IDKEY <> "" Then

                                    .Parameters.AddWithValue("@PARENT_IDKEY", _childObj.PARENT_IDKEY)

                                    sFields = sFields & ",PARENT_IDKEY"
                                    sValues = sValues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out of the group line row.
                                If _childObj.SeqNum <> -1 Then

                                    .Parameters.AddWithValue("@SeqNum", _childObj.SeqNum.ToString)

                                    sFields = sFields & ",SeqNum"
                                    sValues = sValues & ",@SeqNum"
                                End If

                                ' A group line with TxnLineID, ItemGroupRef_ListID and Quantity
                                ' gives "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@Quantity )".
                                sSQLCmdInsert = sSQLCmdInsert & sFields & " ) VALUES ( " & sValues & " )"

                                'execute sql statement
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmdInsert
                            End With
                            ' The group row is inserted before its nested delete and inserts. A
                            ' nested failure therefore leaves this group row stored with only some
                            ' of its item lines.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                            'the table use txnline as parent key. also need to save childs of child
                            '=====================itemlineret=====================
                            'delete existing child record
                            DeleteChildRecordFromDB("itemlineret", _childObj.TxnLineID)

                            ' This nested loop has no Try of its own. The first nested row that
                            ' throws stops the rest of this group's nested rows, and the error is
                            ' recorded under "ItemGroupLine" with the group line's TxnLineID.
                            ' Nested rows raise no progress events and are not counted in any
                            ' total.
                            For Each _obj In _childObj.itemLineRetList

                                ' Both lists are reset for each nested line, after the group
                                ' statement has already run.
                                sFields = ""
                                sValues = ""

                                ' Nested lines go into the same itemlineret table as the direct
                                ' item lines of a check.
                                sSQLCmdInsert = "INSERT INTO itemlineret ( "

                                ' A new command is built for each nested row, so no parameters
                                ' carry over from the group line insert.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()

                                    ' TxnLineID is the only fragment without a leading comma in
                                    ' the nested item line insert as well.
                                    If _obj.TxnLineID <> "" Then

                                        ' The nested line's own TxnLineID is written first, in the
                                        ' same layout as the direct item line insert.
                                        .Parameters.AddWithValue("@TxnLineID", _obj.TxnLineID)

                                        sFields = sFields & "TxnLineID"
                                        sValues = sValues & "@TxnLineID"
                                    End If
                                    If _obj.ItemRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@ItemRef_ListID", _obj.ItemRef_ListID)

                                        sFields = sFields & ",ItemRef_ListID"
                                        sValues = sValues & ",@ItemRef_ListID"
                                    End If
                                    If _obj.ItemRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@ItemRef_FullName", _obj.ItemRef_FullName)

                                        sFields = sFields & ",ItemRef_FullName"
                                        sValues = sValues & ",@ItemRef_FullName"
                                    End If
                                    If _obj.SalesRepRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@SalesRepRef_ListID", _obj.SalesRepRef_ListID)

                                        sFields = sFields & ",SalesRepRef_ListID"
                                        sValues = sValues & ",@SalesRepRef_ListID"
                                    End If
                                    If _obj.SalesRepRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@SalesRepRef_FullName", _obj.SalesRepRef_FullName)

                                        sFields = sFields & ",SalesRepRef_FullName"
                                        sValues = sValues & ",@SalesRepRef_FullName"
                                    End If
                                    If _obj.InvSiteRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@InvSiteRef_ListID", _obj.InvSiteRef_ListID)

                                        sFields = sFields & ",InvSiteRef_ListID"
                                        sValues = sValues & ",@InvSiteRef_ListID"
                                    End If
                                    If _obj.InvSiteRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@InvSiteRef_FullName", _obj.InvSiteRef_FullName)

                                        sFields = sFields & ",InvSiteRef_FullName"
                                        sValues = sValues & ",@InvSiteRef_FullName"
                                    End If
                                    If _obj.InvSiteLocRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _obj.InvSiteLocRef_ListID)

                                        sFields = sFields & ",InvSiteLocRef_ListID"
                                        sValues = sValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If _obj.InvSiteLocRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _obj.InvSiteLocRef_FullName)

                                        sFields = sFields & ",InvSiteLocRef_FullName"
                                        sValues = sValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    If _obj.SerialNumber <> "" Then

                                        .Parameters.AddWithValue("@SerialNumber", _obj.SerialNumber)

                                        sFields = sFields & ",SerialNumber"
                                        sValues = sValues & ",@SerialNumber"
                                    End If
                                    If _obj.LotNumber <> "" Then

                                        .Parameters.AddWithValue("@LotNumber", _obj.LotNumber)

                                        sFields = sFields & ",LotNumber"
                                        sValues = sValues & ",@LotNumber"
                                    End If
                                    ' The nested rows also write Desc to the Description column.
                                    If _obj.Desc <> "" Then

                                        .Parameters.AddWithValue("@Description", _obj.Desc)

                                        sFields = sFields & ",Description"
                                        sValues = sValues & ",@Description"
                                    End If
                                    If _obj.Quantity <> "" Then

                                        ' A nested Quantity that fails to parse ends the nested
                                        ' loop for this group.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_obj.Quantity))

                                        sFields = sFields & ",Quantity"
                                        sValues = sValues & ",@Quantity"
                                    End If
                                    If _obj.UnitOfMeasure <> "" Then

                                        .Parameters.AddWithValue("@UnitOfMeasure", _obj.UnitOfMeasure)

                                        sFields = sFields & ",UnitOfMeasure"
                                        sValues = sValues & ",@UnitOfMeasure"
                                    End If
                                    If _obj.OverrideUOMSetRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _obj.OverrideUOMSetRef_ListID)

                                        sFields = sFields & ",OverrideUOMSetRef_ListID"
                                        sValues = sValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If _obj.OverrideUOMSetRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _obj.OverrideUOMSetRef_FullName)

                                        sFields = sFields & ",OverrideUOMSetRef_FullName"
                                        sValues = sValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If _obj.Cost <> "" Then

                                        ' A nested line whose Cost fails to parse stops the
                                        ' remaining nested lines of this group.
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(_obj.Cost))

                                        sFields = sFields & ",Cost"
                                        sValues = sValues & ",@Cost"
                                    End If
                                    If _obj.Amount <> "" Then

                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_obj.Amount))

                                        sFields = sFields & ",Amount"
                                        sValues = sValues & ",@Amount"
                                    End If
                                    If _obj.CustomerRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@CustomerRef_ListID", _obj.CustomerRef_ListID)

                                        sFields = sFields & ",CustomerRef_ListID"
                                        sValues = sValues & ",@CustomerRef_ListID"
                                    End If
                                    If _obj.CustomerRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@CustomerRef_FullName", _obj.CustomerRef_FullName)

                                        sFields = sFields & ",CustomerRef_FullName"
                                        sValues = sValues & ",@CustomerRef_FullName"
                                    End If
                                    If _obj.ClassRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@ClassRef_ListID", _obj.ClassRef_ListID)

                                        sFields = sFields & ",ClassRef_ListID"
                                        sValues = sValues & ",@ClassRef_ListID"
                                    End If
                                    If _obj.ClassRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@ClassRef_FullName", _obj.ClassRef_FullName)

                                        sFields = sFields & ",ClassRef_FullName"
                                        sValues = sValues & ",@ClassRef_FullName"
                                    End If
                                    If _obj.SalesTaxCodeRef_ListID <> "" Then

                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _obj.SalesTaxCodeRef_ListID)

                                        sFields = sFields & ",SalesTaxCodeRef_ListID"
                                        sValues = sValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If _obj.SalesTaxCodeRef_FullName <> "" Then

                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _obj.SalesTaxCodeRef_FullName)

                                        sFields = sFields & ",SalesTaxCodeRef_FullName"
                                        sValues = sValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If _obj.BillableStatus <> "" Then

                                        .Parameters.AddWithValue("@BillableStatus", _obj.BillableStatus)

                                        sFields = sFields & ",BillableStatus"
                                        sValues = sValues & ",@BillableStatus"
                                    End If
                                    If _obj.LinkedTxnID <> "" Then

                                        .Parameters.AddWithValue("@LinkedTxnID", _obj.LinkedTxnID)

                                        sFields = sFields & ",LinkedTxnID"
                                        sValues = sValues & ",@LinkedTxnID"
                                    End If
                                    If _obj.LinkedTxnLineID <> "" Then

                                        .Parameters.AddWithValue("@LinkedTxnLineID", _obj.LinkedTxnLineID)

                                        sFields = sFields & ",LinkedTxnLineID"
                                        sValues = sValues & ",@LinkedTxnLineID"
                                    End If
                                    If _obj.CustomField1 <> "" Then

                                        .Parameters.AddWithValue("@CustomField1", _obj.CustomField1)

                                        sFields = sFields & ",CustomField1"
                                        sValues = sValues & ",@CustomField1"
                                    End If
                                    If _obj.CustomField2 <> "" Then

                                        .Parameters.AddWithValue("@CustomField2", _obj.CustomField2)

                                        sFields = sFields & ",CustomField2"
                                        sValues = sValues & ",@CustomField2"
                                    End If
                                    If _obj.CustomField3 <> "" Then

                                        .Parameters.AddWithValue("@CustomField3", _obj.CustomField3)

                                        sFields = sFields & ",CustomField3"
                                        sValues = sValues & ",@CustomField3"
                                    End If
                                    If _obj.CustomField4 <> "" Then

                                        .Parameters.AddWithValue("@CustomField4", _obj.CustomField4)

                                        sFields = sFields & ",CustomField4"
                                        sValues = sValues & ",@CustomField4"
                                    End If
                                    If _obj.CustomField5 <> "" Then

                                        .Parameters.AddWithValue("@CustomField5", _obj.CustomField5)

                                        sFields = sFields & ",CustomField5"
                                        sValues = sValues & ",@CustomField5"
                                    End If
                                    If _obj.CustomField6 <> "" Then

                                        .Parameters.AddWithValue("@CustomField6", _obj.CustomField6)

                                        sFields = sFields & ",CustomField6"
                                        sValues = sValues & ",@CustomField6"
                                    End If
                                    If _obj.CustomField7 <> "" Then

                                        .Parameters.AddWithValue("@CustomField7", _obj.CustomField7)

                                        sFields = sFields & ",CustomField7"
                                        sValues = sValues & ",@CustomField7"
                                    End If
                                    If _obj.CustomField8 <> "" Then

                                        .Parameters.AddWithValue("@CustomField8", _obj.CustomField8)

                                        sFields = sFields & ",CustomField8"
                                        sValues = sValues & ",@CustomField8"
                                    End If
                                    If _obj.CustomField9 <> "" Then

                                        .Parameters.AddWithValue("@CustomField9", _obj.CustomField9)

                                        sFields = sFields & ",CustomField9"
                                        sValues = sValues & ",@CustomField9"
                                    End If
                                    If _obj.CustomField10 <> "" Then

                                        .Parameters.AddWithValue("@CustomField10", _obj.CustomField10)

                                        sFields = sFields & ",CustomField10"
                                        sValues = sValues & ",@CustomField10"
                                    End If
                                    If _obj.CustomField11 <> "" Then

                                        .Parameters.AddWithValue("@CustomField11", _obj.CustomField11)

                                        sFields = sFields & ",CustomField11"
                                        sValues = sValues & ",@CustomField11"
                                    End If
                                    If _obj.CustomField12 <> "" Then

                                        .Parameters.AddWithValue("@CustomField12", _obj.CustomField12)

                                        sFields = sFields & ",CustomField12"
                                        sValues = sValues & ",@CustomField12"
                                    End If
                                    If _obj.CustomField13 <> "" Then

                                        .Parameters.AddWithValue("@CustomField13", _obj.CustomField13)

                                        sFields = sFields & ",CustomField13"
                                        sValues = sValues & ",@CustomField13"
                                    End If
                                    If _obj.CustomField14 <> "" Then

                                        .Parameters.AddWithValue("@CustomField14", _obj.CustomField14)

                                        sFields = sFields & ",CustomField14"
                                        sValues = sValues & ",@CustomField14"
                                    End If
                                    If _obj.CustomField15 <> "" Then

                                        .Parameters.AddWithValue("@CustomField15", _obj.CustomField15)

                                        sFields = sFields & ",CustomField15"
                                        sValues = sValues & ",@CustomField15"
                                    End If
                                    ' The nested line carries its own PARENT_IDKEY and, in the
                                    ' next block, its own GroupPARENT_IDKEY. Both come from the
                                    ' object and are not copied from the group line.
                                    If _obj.PARENT_IDKEY <> "" Then

                                        .Parameters.AddWithValue("@PARENT_IDKEY", _obj.PARENT_IDKEY)

                                        sFields = sFields & ",PARENT_IDKEY"
                                        sValues = sValues & ",@PARENT_IDKEY"
                                    End If
                                    ' The nested item line writes GroupPARENT_IDKEY only when it
                                    ' is set.
                                    If _obj.GroupPARENT_IDKEY <> "" Then

                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _obj.GroupPARENT_IDKEY)

                                        sFields = sFields & ",GroupPARENT_IDKEY"
                                        sValues = sValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 leaves the column out of the nested item line
                                    ' row.
                                    If _obj.SeqNum <> -1 Then

                                        .Parameters.AddWithValue("@SeqNum", _obj.SeqNum.ToString)

                                        sFields = sFields & ",SeqNum"
                                        sValues = sValues & ",@SeqNum"
                                    End If

                                    ' The nested statement uses the same column names as the
                                    ' direct item line insert, so both kinds of row fill the same
                                    ' itemlineret columns.
                                    sSQLCmdInsert = sSQLCmdInsert & sFields & " ) VALUES ( " & sValues & " )"

                                    'execute sql statement
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmdInsert
                                End With
                                ' The nested row is written right after the delete above, inside
                                ' the group line's Try.
                                commandMySQL.ExecuteNonQuery()
                                ' Each nested line's command is disposed after it runs, and the
                                ' next nested line or group line builds a new one.
                                commandMySQL.Dispose()

                            Next

                        Catch ex As Exception
                            ' When a nested row fails, the logged SQL is the nested row's
                            ' statement and not the group line's.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & _childObj.TxnLineID & ". " & sSQLCmdInsert & " " & ex.Message, gMyName, False)
                            ' Failures in the nested item lines are reported under "ItemGroupLine"
                            ' with the group line's TxnLineID.
                            NewError("ItemGroupLine", "Populating MySQL server db", ex.Message, _childObj.TxnLineID)
                        End Try
                    Next

                    ' An empty name closes the item group line table for this check.
                    RaiseEvent ChildTableEvent("")

                End If

            Next

        End If

    End Sub

#End Region

End Class
